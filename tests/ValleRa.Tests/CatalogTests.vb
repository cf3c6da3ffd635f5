''' <summary>
''' Writes small star catalogues into a temporary folder, one file per one-degree declination zone,
''' and checks field extraction, magnitude sort, proper-motion position, nearest-star search and
''' lookup by sequence number. The UCAC4 test writes the records and the RA index itself, while the
''' Tycho test lets KepLib write the files and build the index. A 0.1 degree field around the zone
''' 100 group returns only its three close stars.
''' </summary>
Public Class CatalogTests
    Const MasPerDeg As Integer = 3600000

    ' Zone z (Dec z - 90 to z - 89) holds one star at RA 180; zone 100 also holds three stars near
    ' RA 50.01, Dec 10.5 in the centre of a 0.1 degree field. Sequence numbers start at 10 z + 1.
    Private Shared Function Stars(Zone As Integer) As Integer()()
        ' Fields are sequence number, RA and Dec in milliarcseconds, magnitude and Dec motion; Dec
        ' sits half a degree above the zone's lower edge, e.g. 10.5 degrees for zone 100.
        Dim Far() As Integer = {10 * Zone + 1, 180 * MasPerDeg, (Zone - 90) * MasPerDeg + MasPerDeg \ 2, 15000, 0}
        If Zone <> 100 Then Return {Far}
        ' Renumbered so it does not clash with 1001.
        Far(0) = 1004
        Return {New Integer() {1001, 50 * MasPerDeg, CInt(10.5 * MasPerDeg), 12000, 0},
                New Integer() {1002, CInt(50.01 * MasPerDeg), CInt(10.5 * MasPerDeg), 9000, 100},
                New Integer() {1003, CInt(50.02 * MasPerDeg), CInt(10.52 * MasPerDeg), 11000, 0}, Far}
    End Function

    Private Shared Function TempDir(Sub1 As String) As String
        Dim D As String = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())
        Directory.CreateDirectory(Path.Combine(D, Sub1))
        Return D
    End Function

    <Fact>
    Public Sub Ucac4ExtractionSortNearestAndSequenceNumber()
        Dim D As String = TempDir("UC4")
        Dim Index(180, 360) As Integer
        For Zone = 0 To 179
            Using W As New BinaryWriter(File.Create(Path.Combine(D, "UC4", "Z" & Zone.ToString("000") & ".UC4")))
                For Each S In Stars(Zone)
                    W.Write(S(0)) : W.Write(S(1)) : W.Write(S(2))
                    ' 20-byte record: three 32-bit integers, then four 16-bit fields.
                    W.Write(CShort(S(3))) : W.Write(0S) : W.Write(CShort(S(4))) : W.Write(0S)
                    For Deg = 0 To 360
                        If S(1) >= Deg * MasPerDeg Then Index(Zone, Deg) += 1
                    Next
                Next
            End Using
            ' Turns the count of stars at or past each RA degree into the count below it: for zone
            ' 100, degree 50 gives 4 - 4 = 0 and degree 51 gives 4 - 1 = 3.
            For Deg = 0 To 360 : Index(Zone, Deg) = Stars(Zone).Length - Index(Zone, Deg) : Next
        Next
        Dim FN As Integer = FreeFile()
        FileOpen(FN, Path.Combine(D, "UC4", "Index.UC4"), OpenMode.Binary, OpenAccess.Write)
        FilePut(FN, Index, -1, False, False)
        FileClose(FN)
        UCAC4.KeplerDirectory = D

        Dim Cat(2) As UCAC4.UC4Type, N As Integer, RA, Dec, Dist As Double
        UCAC4.MakeUC4Catalog(Dms(50.01, 0, 0), Dms(10.5, 0, 0), Dms(0.1, 0, 0), 99999, Cat, N, 10)
        Assert.Equal(3, N)
        UCAC4.SortUC4byMag(Cat, N)
        Assert.Equal({1002, 1003, 1001}, {Cat(0).SeqNum, Cat(1).SeqNum, Cat(2).SeqNum})
        UCAC4.UC4ToRad(Cat(0), 2010, RA, Dec)
        Near(Dms(50.01, 0, 0), RA, 0.001)
        ' Star 1002's Dec motion of 100 is expected to put it one arcsecond north of its stored
        ' place at epoch 2010.
        Near(Dms(10.5, 0, 1), Dec, 0.001)
        Assert.Equal(1003, UCAC4.FindNearestUC4(Dms(50.02, 0, 0.5), Dms(10.52, 0, 0), Dms(0.1, 0, 0), 2000, Dist).SeqNum)
        ' The offset is 0.5 arcsecond in RA only, shrunk by cos Dec on the sky.
        Assert.Equal(0.5 * Cos(Dms(10.52, 0, 0)), Dist, 3)
        Assert.Equal(CInt(50.02 * MasPerDeg), UCAC4.ReadUC4RecordBySeqNum(1003).RAmAS)
        Directory.Delete(D, True)
    End Sub

    <Fact>
    Public Sub TychoExtractionNearestAndSequenceNumber()
        Dim D As String = TempDir("TychoSAO")
        KepLib.KeplerDirectory = D
        For Zone = 0 To 179
            Dim T As New List(Of KepLib.TychoSAOType)
            For Each S In Stars(Zone)
                Dim R As KepLib.TychoSAOType
                ' Integer division: 12000 becomes 1200.
                R.SeqNum = S(0) : R.RAmAS = S(1) : R.DecmAS = S(2) : R.VMag = CShort(S(3) \ 10) : R.DecPM = CShort(S(4))
                T.Add(R)
            Next
            KepLib.WriteTycFile(KepLib.GetTycFileName(Zone), T.ToArray(), T.Count)
        Next
        ' Four records of 31 bytes.
        Assert.Equal(4 * 31L, New FileInfo(Path.Combine(D, "TychoSAO", "Z100.tyc")).Length)
        KepLib.MakeTycIndex()
        Dim Cat(9) As KepLib.TychoSAOType, N As Integer, Dist As Double
        KepLib.MakeTycCatalog(Dms(50.01, 0, 0), Dms(10.5, 0, 0), Dms(0.1, 0, 0), 99999, Cat, N, 10)
        Assert.Equal(3, N)
        Assert.Equal(1003, KepLib.FindNearestTyc(Dms(50.02, 0, 0.5), Dms(10.52, 0, 0), Dms(0.1, 0, 0), 2000, Dist).SeqNum)
        Assert.Equal(0.5 * Cos(Dms(10.52, 0, 0)), Dist, 3)
        Assert.Equal(CInt(50.02 * MasPerDeg), KepLib.ReadTycRecordBySeqNum(1003).RAmAS)
        Directory.Delete(D, True)
    End Sub
End Class
