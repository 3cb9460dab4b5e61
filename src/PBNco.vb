''' <summary>
''' One record of the PBN collection: the tags of one deal as mySetPBNclsData hands them to PBNco.Add.
''' </summary>
Public Class PBNcls
    ''' <summary>
    ''' Key is both the record's own field and, when not empty, its lookup key in the collection. A
    ''' record added with an empty key can be reached only by position or by enumeration.
    ''' </summary>
    Public Key As String
    Public PBNcount As String
    Public PBNevent As String
    Public PBNsite As String
    Public PBNdate As String
    Public PBNboard As String
    Public PBNwest As String
    Public PBNnorth As String
    Public PBNeast As String
    Public PBNsouth As String
    Public PBNdealer As String
    Public PBNvulnerable As String
    Public PBNgenerator As String
    Public PBNdeal As String
    Public PBNdeclarer As String
    Public PBNcontract As String
    Public PBNresult As String
    Public PBNround As String
    Public PBNroom As String
    Public PBNtable As String
    Public PBNscore As String
    Public PBNscoreMP As String
    Public PBNscoreIMP As String
    Public PBNscoring As String
    Public PBNscoreRubber As String
    Public PBNauction As String
    Public PBNplay As String
    Public PBNcommentMain As String
    Public PBNscoreHeader As String
    Public PBNscoreTable As String
    Public PBNtotalScoreHeader As String
    Public PBNtotalScoreTable As String
    Public PBNoptimumScore As String
    Public PBNoptimumResultHeader As String
    Public PBNoptimumResultTable As String
    Public PBNsCount As String
End Class

''' <summary>
''' The collection of PBN records, indexed from 1 or by key, in the order they were added.
''' </summary>
Public Class PBNco
    Implements IEnumerable

    ''' <summary>
    ''' Holds the PBNcls objects in the order they were added. A Visual Basic Collection counts
    ''' positions from 1 and compares string keys without regard to case.
    ''' </summary>
    Private mCol As New Collection

    ''' <summary>
    ''' Add copies each argument into the PBNcls field of the same name and stores the new object.
    ''' It returns that same object, so field changes the caller makes afterwards also show through
    ''' Item and enumeration.
    ''' </summary>
    Public Function Add(ByVal Key As String, ByVal PBNcount As String, ByVal PBNevent As String, ByVal PBNsite As String,
                        ByVal PBNdate As String, ByVal PBNboard As String, ByVal PBNwest As String, ByVal PBNnorth As String,
                        ByVal PBNeast As String, ByVal PBNsouth As String, ByVal PBNdealer As String, ByVal PBNvulnerable As String,
                        ByVal PBNgenerator As String, ByVal PBNdeal As String, ByVal PBNdeclarer As String, ByVal PBNcontract As String,
                        ByVal PBNresult As String, ByVal PBNround As String, ByVal PBNroom As String, ByVal PBNtable As String,
                        ByVal PBNscore As String, ByVal PBNscoreMP As String, ByVal PBNscoreIMP As String, ByVal PBNscoring As String,
                        ByVal PBNscoreRubber As String, ByVal PBNauction As String, ByVal PBNplay As String, ByVal PBNcommentMain As String,
                        ByVal PBNscoreHeader As String, ByVal PBNscoreTable As String, ByVal PBNtotalScoreHeader As String,
                        ByVal PBNtotalScoreTable As String, ByVal PBNoptimumScore As String, ByVal PBNoptimumResultHeader As String,
                        ByVal PBNoptimumResultTable As String, ByVal PBNsCount As String) As PBNcls
        Dim objNewMember As New PBNcls
        With objNewMember
            .Key = Key
            .PBNcount = PBNcount
            .PBNevent = PBNevent
            .PBNsite = PBNsite
            .PBNdate = PBNdate
            .PBNboard = PBNboard
            .PBNwest = PBNwest
            .PBNnorth = PBNnorth
            .PBNeast = PBNeast
            .PBNsouth = PBNsouth
            .PBNdealer = PBNdealer
            .PBNvulnerable = PBNvulnerable
            .PBNgenerator = PBNgenerator
            .PBNdeal = PBNdeal
            .PBNdeclarer = PBNdeclarer
            .PBNcontract = PBNcontract
            .PBNresult = PBNresult
            .PBNround = PBNround
            .PBNroom = PBNroom
            .PBNtable = PBNtable
            .PBNscore = PBNscore
            .PBNscoreMP = PBNscoreMP
            .PBNscoreIMP = PBNscoreIMP
            .PBNscoring = PBNscoring
            .PBNscoreRubber = PBNscoreRubber
            .PBNauction = PBNauction
            .PBNplay = PBNplay
            .PBNcommentMain = PBNcommentMain
            .PBNscoreHeader = PBNscoreHeader
            .PBNscoreTable = PBNscoreTable
            .PBNtotalScoreHeader = PBNtotalScoreHeader
            .PBNtotalScoreTable = PBNtotalScoreTable
            .PBNoptimumScore = PBNoptimumScore
            .PBNoptimumResultHeader = PBNoptimumResultHeader
            .PBNoptimumResultTable = PBNoptimumResultTable
            .PBNsCount = PBNsCount
        End With
        ' Len gives 0 for both an empty string and Nothing, so either kind of key takes the
        ' keyless branch.
        If Len(Key) = 0 Then
            mCol.Add(objNewMember)
        Else
            ' A key that is already present makes Collection.Add throw an ArgumentException, and
            ' nothing is stored. Because keys are compared case-insensitively, "Board1" and
            ' "BOARD1" count as duplicates.
            mCol.Add(objNewMember, Key)
        End If
        ' The returned reference is the same object now held in mCol.
        Add = objNewMember
    End Function

    ''' <summary>
    ''' A numeric argument is a 1-based position, so Item(1) is the first record added. A String
    ''' argument is looked up as a key, even when it holds digits. A missing key or a position
    ''' outside 1 to Count throws.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal vntIndexKey As Object) As PBNcls
        Get
            Item = mCol.Item(vntIndexKey)
        End Get
    End Property

    Public ReadOnly Property Count() As Integer
        Get
            Count = mCol.Count()
        End Get
    End Property

    ''' <summary>
    ''' Removing by position shifts every later record down by one. For example, after Remove(2),
    ''' the record that was at 3 is now at 2, so any positions saved before the removal no longer
    ''' point at the same records.
    ''' </summary>
    Public Sub Remove(ByVal vntIndexKey As Object)
        mCol.Remove(vntIndexKey)
    End Sub

    ''' <summary>
    ''' This lets For Each walk the records in insertion order. Each item comes back typed as
    ''' Object.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        GetEnumerator = mCol.GetEnumerator()
    End Function
End Class
