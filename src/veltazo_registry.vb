''' <summary>
''' Sets file-type icons for four extensions under HKCR and clears the existing .pbn association,
''' with every registry call going through the shared clsRegistryAccess instance veltazoREG.
''' setRegistry fills the shared arrays sPRGok, sREGentry and iIconInfile and then walks the
''' extensions. CheckForPrograms reads sPRGok, so it only has entries to compare after setRegistry
''' has filled them. KillVugraphLinkToPBN deletes the .pbn icon and extension entries under
''' HKLM\SOFTWARE\Classes and HKCR, then writes WordPad.exe as the .pbn default in both places.
''' </summary>
Module veltazo_registry

    Public Const sPBN As String = ".pbn"
    Public Const sDUP As String = ".dup"
    Public Const sDLM As String = ".dlm"
    Public Const sSBD As String = ".sbd"

    Public Const sRIP As String = "bd_ripemd.dll"
    Public Const sBAT As String = "batchconverterdll.dll"
    Public Const sWRI As String = "writedllm.dll"

    ''' <summary>
    ''' Name of the subkey under each extension whose default value holds the icon as path, comma,
    ''' icon index.
    ''' </summary>
    Public Const sDEF As String = "DefaultIcon"

    Public veltazoREG As New HandprintPBN.clsRegistryAccess

    ''' <summary>
    ''' Takes the return of each registry call in setRegistry and is overwritten by the next, so
    ''' afterwards it holds only the last result.
    ''' </summary>
    Public jjREGhandle As Integer

    ''' <summary>
    ''' Program file names whose existing icon setting setRegistry keeps; indexes 1 to 6 are filled
    ''' by setRegistry.
    ''' </summary>
    Public sPRGok(6) As String

    ''' <summary>
    ''' Fallback passed to ReadString; it has no comma or backslash, so it is compared whole,
    ''' matches nothing in sPRGok, and the icon gets rewritten.
    ''' </summary>
    Public Const sERR As String = "abracadabra"

    ''' <summary>
    ''' Parallel arrays used at indexes 1 to 4: an extension and its icon index in this executable,
    ''' e.g. .dup with 3, .sbd with 2.
    ''' </summary>
    Public sREGentry(4) As String
    Public iIconInfile(4) As Integer

    Public Function KillVugraphLinkToPBN() As Boolean
        Dim first As Boolean
        Dim second As Boolean
        Dim third As Boolean

        Dim iExtDefault As Integer
        Dim iExtKey As Integer

        Dim iWriteHKCR As Integer
        Dim iWriteHKLM As Integer

        Dim iIconValue As Integer
        Dim iIconKey As Integer

        Dim iIconDefault As Integer
        Dim iExtValue As Integer

        'HKEY_LOCAL_MACHINE\SOFTWARE\Classes\.pbn
        'HKEY_LOCAL_MACHINE\SOFTWARE\Classes\.pbn\Defaulticon

        'HKEY_CLASSES_ROOT\Vugraph.Document        

        'HKEY_CLASSES_ROOT\.pbn
        'HKEY_CLASSES_ROOT\.pbn\Defaulticon

        ''''''''''''''''''''''''''''''''''''
        ' HKEY_LOCAL_MACHINE
        ' HKLM\SOFTWARE\Classes\.pbn\Defaulticon DefaultIcon (Value Not Set)
        ' HKLM\SOFTWARE\Classes\.pbn\Defaulticon DefaultIcon "%ProgramFiles%\Vugraph\Vugraph.exe,-208"
        ' HKLM\SOFTWARE\Classes\.pbn\DefaultIcon
        ' HKLM\SOFTWARE\Classes\.pbn (Default) "Vugraph.Document"
        ' HKLM\SOFTWARE\Classes\.pbn
        iExtDefault = 0
        iExtKey = 0

        iWriteHKCR = 0
        iWriteHKLM = 0

        iIconValue = 0
        iIconDefault = 0
        iIconKey = 0
        iExtValue = 0

        ' The DefaultIcon subkey is cleared before the extension key; registry names ignore case,
        ' so Defaulticon and DefaultIcon are the same key.
        iIconValue = veltazoREG.KillValue("HKLM\SOFTWARE\Classes\.pbn\Defaulticon", "")
        iIconDefault = veltazoREG.KillValue("HKLM\SOFTWARE\Classes\.pbn\Defaulticon", "(Default)")
        iIconKey = veltazoREG.KillKey("HKLM\SOFTWARE\Classes\.pbn\DefaultIcon")

        iExtValue = veltazoREG.KillValue("HKLM\SOFTWARE\Classes\.pbn", "")  ' is (Default) for key, but "" for value...
        iExtDefault = veltazoREG.KillValue("HKLM\SOFTWARE\Classes\.pbn", "(Default)")
        iExtKey = veltazoREG.KillKey("HKLM\SOFTWARE\Classes\.pbn\")

        ' All six deletes have already run even if one returned 0; first is True only when every
        ' one returned nonzero, so one missing value makes the function return False.
        first = IIf((iIconValue = 0 Or
                    iIconDefault = 0 Or
                    iIconKey = 0 Or
                    iExtValue = 0 Or
                    iExtDefault = 0 Or
                    iExtKey = 0), False, True)

        ''''''''''''''''''''''''''''''''''''
        'HKCR\.pbn\Defaulticon DefaultIcon (Value Not Set)
        'HKCR\.pbn\Defaulticon DefaultIcon "%ProgramFiles%\Vugraph\Vugraph.exe,-207"
        'HKCR\.pbn\DefaultIcon
        'HKCR\.pbn (Default) "Vugraph.Document"
        'HKCR\.pbn
        iExtDefault = 0
        iExtKey = 0

        iWriteHKCR = 0
        iWriteHKLM = 0

        iIconValue = 0
        iIconDefault = 0
        iIconKey = 0
        iExtValue = 0

        iIconValue = veltazoREG.KillValue("HKCR\.pbn\Defaulticon", "")
        iIconDefault = veltazoREG.KillValue("HKCR\.pbn\Defaulticon", "(Default)")
        iIconKey = veltazoREG.KillKey("HKCR\.pbn\DefaultIcon")

        iExtValue = veltazoREG.KillValue("HKCR\.pbn", "")  ' is (Default) for key, but "" for value...
        iExtDefault = veltazoREG.KillValue("HKCR\.pbn", "(Default)")
        iExtKey = veltazoREG.KillKey("HKCR\.pbn")

        second = IIf((iIconValue = 0 Or
                    iIconDefault = 0 Or
                    iIconKey = 0 Or
                    iExtValue = 0 Or
                    iExtDefault = 0 Or
                    iExtKey = 0), False, True)

        ''''''''''''''''''''''''''''''''''''

        iWriteHKLM = veltazoREG.WriteString("HKLM\SOFTWARE\Classes\.pbn", "@", "WordPad.exe")
        iWriteHKCR = veltazoREG.WriteString("HKCR\.pbn", "@", "WordPad.exe")

        third = IIf((iWriteHKLM = 0 Or
                    iWriteHKCR = 0), False, True)

        ''''''''''''''''''''''''''''''''''''
        Return first And second And third
    End Function

    Public Function setRegistry() As Boolean

        Dim aint As Integer
        Dim bint As Integer

        Dim sREGkey As String
        Dim sREGsubkey As String
        Dim sREGvalue As String
        Dim apppath As String
        Dim sREGdata As String
        Dim sREGold As String
        Dim batIsOK As Boolean

        sPRGok(1) = "bigdeal.exe"
        sPRGok(2) = "batchconverterstd.exe"
        sPRGok(3) = "import_export.exe"
        sPRGok(4) = "handprint.exe"

        sPRGok(5) = "bosarchive.exe"
        sPRGok(6) = "bosfinder.exe"


        sREGentry(1) = sPBN
        iIconInfile(1) = 1

        sREGentry(2) = sDUP
        iIconInfile(2) = 3

        sREGentry(3) = sDLM
        iIconInfile(3) = 3

        sREGentry(4) = sSBD
        iIconInfile(4) = 2

        ' Executable path with a trailing comma, so appending an icon index gives the path,index
        ' form used for DefaultIcon, e.g. index 1 for .pbn.
        apppath = My.Application.Info.DirectoryPath & "\" & My.Application.Info.AssemblyName & ".exe,"
        sREGvalue = myDelDouble(apppath)

        For aint = 1 To 4

            sREGkey = "HKCR\" & sREGentry(aint)

            sREGsubkey = sREGkey & "\" & sDEF

            sREGdata = sREGvalue & iIconInfile(aint)

            ' No extension key creates both keys; a key with no subkeys or no DefaultIcon gets
            ' DefaultIcon created; only an existing DefaultIcon is read, and it is kept when it
            ' names a listed program.
            If veltazoREG.KeyExists(sREGkey) Then
                If veltazoREG.HaveSubkey(sREGkey) Then
                    If veltazoREG.KeyExists(sREGsubkey) Then
                        sREGold = veltazoREG.ReadString(sREGsubkey, "@", sERR)
                        ' Only the text before the first comma is the program path:
                        ' "C:\Tools\Viewer.exe,-207" becomes C:\Tools\Viewer.exe, not listed, so
                        ' it is replaced; with no comma bint is 0 and the whole value is used.
                        bint = InStr(sREGold, ",")
                        If bint > 0 Then sREGold = Left(sREGold, bint - 1)
                        batIsOK = CheckForPrograms(sREGold)
                        If batIsOK Then

                        Else
                            jjREGhandle = veltazoREG.KillKey(sREGsubkey)
                            jjREGhandle = veltazoREG.CreateKey(sREGsubkey)
                            jjREGhandle = veltazoREG.WriteString(sREGsubkey, "@", sREGdata)
                        End If
                    Else  ' doesnt havesubkey
                        jjREGhandle = veltazoREG.CreateKey(sREGsubkey)
                        jjREGhandle = veltazoREG.WriteString(sREGsubkey, "@", sREGdata)
                    End If
                Else
                    jjREGhandle = veltazoREG.CreateKey(sREGsubkey)
                    jjREGhandle = veltazoREG.WriteString(sREGsubkey, "@", sREGdata)
                End If
            Else
                jjREGhandle = veltazoREG.CreateKey(sREGkey)
                jjREGhandle = veltazoREG.CreateKey(sREGsubkey)
                jjREGhandle = veltazoREG.WriteString(sREGsubkey, "@", sREGdata)
            End If

        Next


        ' Every path ends here, so callers get True even when a registry call failed.
        Return True
    End Function
    Private Function CheckForPrograms(ByRef sPR As String) As Boolean
        CheckForPrograms = False
        Dim aint As Integer

        ' Only the file name after the last backslash is compared, so "C:\BOS\BigDeal.exe" is
        ' recognised as bigdeal.exe.
        For aint = LBound(sPRGok) To UBound(sPRGok)
            ' Trim and LCase make the match ignore case and surrounding spaces; the loop does not
            ' stop at a hit, so any one match yields True.
            If Trim(LCase(Mid(sPR, InStrRev(sPR, "\") + 1))) = Trim(LCase(sPRGok(aint))) Then
                CheckForPrograms = True
            End If
        Next

    End Function
End Module
