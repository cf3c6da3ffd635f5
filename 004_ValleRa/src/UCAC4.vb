' Reads, writes and searches a star catalog kept as one binary file per one-degree declination
' zone, each holding fixed 20-byte records, plus an older fixed-width text format parsed by column
' ranges. Zone files are found by zero-padded names, and two lazily loaded 181×361 index tables
' turn a zone and whole RA degree into record bounds, so range reads can seek straight to them.
' MakeUC4Catalog traces the edge of a circular field, works out the RA span it touches in each
' zone, and pulls those spans through ReadUC4SubCat and ReadUC4Records. It then keeps only the
' stars inside the radius. A table of each zone's first sequence number, also built lazily, lets
' single records be read or overwritten by catalog number. The shared index arrays stay all zero
' until they are loaded, and a fixed probe entry being zero is the only test for "not loaded yet".
Imports System.IO

Public Class UCAC4

    ''' <summary>
    ''' One record of the text format, every field held as an Integer and filled column range by
    ''' column range in ReadUCAC4Prerelease.
    ''' </summary>
    Private Structure UCAC4PreType
        Dim RAmAS As Integer
        Dim DecmAS As Integer
        Dim UCAC4mMag As Integer
        Dim ApmMag As Integer
        Dim ObTypeFlag As Integer
        Dim DoubleStarFlag As Integer
        Dim CatFlag As Integer
        Dim RAPM As Integer
        Dim DecPM As Integer
        Dim ID2MASS As Integer
        Dim Jmag As Integer
        Dim Hmag As Integer
        Dim Kmag As Integer
        Dim Bmag As Integer
        Dim Vmag As Integer
        Dim gmag As Integer
        Dim rmag As Integer
        Dim imag As Integer
        Dim LEDAMatch As Integer
        Dim ExtendedSource As Integer
        Dim MPOS As Integer
        Dim HipCat As Integer
        Dim TyCat As Integer
        Dim AC2000 As Integer
        Dim AGK2Bonn As Integer
        Dim AGK2Ham As Integer
        Dim ZA As Integer
        Dim BY As Integer
        Dim Lick As Integer
        Dim NPM As Integer
        Dim SPM As Integer
    End Structure

    ''' <summary>
    ''' In-memory form of one binary record: three Int32 values then four Int16 values, in the order
    ''' every reader and WriteUC4Record use. Positions are in milliarcseconds. Magnitudes are
    ''' compared against MagLim values such as 14000, and Flags bits 5 and 11 are tested by IsTycho
    ''' and IsTychoSAO.
    ''' </summary>
    Structure UC4Type
        Dim SeqNum As Integer
        Dim RAmAS As Integer
        Dim DecmAS As Integer
        Dim Mag As Short
        Dim RAPM As Short
        Dim DecPM As Short
        Dim Flags As Short
    End Structure

    ''' <summary>
    ''' Largest sequence number the by-number lookups accept; MakeSeqNumIndex stores one more than
    ''' this in UC4SeqNum(180) so the last zone's range has an upper end.
    ''' </summary>
    Const MaxUC4SeqNum As Integer = 112466258
    ''' <summary>
    ''' 4+4+4 bytes for the Integers plus 2+2+2+2 for the Shorts; file lengths are divided by this
    ''' to count records, and record n starts at byte n*20.
    ''' </summary>
    Const NumBytesPerUC4 As Integer = 20

    ''' <summary>
    ''' Per zone and RA degree, the record numbers used as read bounds for the full-depth zone
    ''' files; loaded from Index.UC4 on first need and treated as unloaded while entry (10,10) is
    ''' zero.
    ''' </summary>
    Shared UC4Index(180, 360) As Integer
    ''' <summary>
    ''' Same layout as UC4Index but for the files in the Mag14 folder, used when the magnitude limit
    ''' is 14000 or fainter-excluding (MagLim &lt;= 14000).
    ''' </summary>
    Shared UC4Mag14Index(180, 360) As Integer
    ''' <summary>
    ''' UC4SeqNum(z) is the sequence number of the first record in zone z (0 to 179), with entry 180
    ''' as an upper sentinel; entry 10 being zero means it has not been built.
    ''' </summary>
    Shared UC4SeqNum(180) As Integer

    ''' <summary>
    ''' File names are appended by plain concatenation, so this folder must end with a separator.
    ''' </summary>
    Shared DirectoryUCAC4Pre As String = "C:\Users\StarUser\Documents\UCAC4 Prerelease\Unzipped\"
    ''' <summary>
    ''' These subfolder names are concatenated onto KeplerDirectory, so their leading and trailing
    ''' backslashes supply the path separators.
    ''' </summary>
    Shared DirectoryUC4 As String = "\UC4\"
    Shared DirUC4Mag14 As String = "\UC4Mag14\"
    ''' <summary>
    ''' Root for the binary zone files and index files: a Kepler folder in the user's Documents
    ''' folder.
    ''' </summary>
    Public Shared KeplerDirectory As String = System.IO.Path.Combine( _
                                    System.Environment.GetFolderPath(System.Environment.SpecialFolder.MyDocuments), "Kepler")


    ''' <summary>
    ''' Joins fields with two spaces, covering the fields from RAmAS through AC2000; the AGK2Bonn
    ''' through SPM flags are not included in the text.
    ''' </summary>
    Private Shared Function UCAC4PreToStr(ByVal U As UCAC4PreType) As String
        Dim S As String
        S = U.RAmAS & "  " & U.DecmAS & "  " & U.UCAC4mMag & "  " & U.ApmMag & "  " & U.ObTypeFlag
        S = S & "  " & U.DoubleStarFlag & "  " & U.CatFlag & "  " & U.RAPM & "  " & U.DecPM & "  "
        S = S & U.ID2MASS & "  " & U.Jmag & "  " & U.Hmag & "  " & U.Kmag & "  " & U.Bmag & "  "
        S = S & U.Vmag & "  " & U.gmag & "  " & U.rmag & "  " & U.imag & "  " & U.LEDAMatch & "  "
        S = S & U.ExtendedSource & "  " & U.MPOS & "  " & U.HipCat & "  " & U.TyCat & "  " & U.AC2000
        UCAC4PreToStr = S
    End Function

    ''' <summary>
    ''' Milliarcseconds divided by 3,600,000 give degrees, for example RAmAS 648,000,000 gives 180;
    ''' rounding to six places keeps about 0.0036 arcsecond.
    ''' </summary>
    Shared Function UC4ToStrDeg(ByVal UC4 As UC4Type) As String
        Dim RADeg, DecDeg As Double

        RADeg = UC4.RAmAS / (60 * 60 * 1000)
        DecDeg = UC4.DecmAS / (60 * 60 * 1000)
        UC4ToStrDeg = Math.Round(RADeg, 6) & "  " & Math.Round(DecDeg, 6) & "  " & UC4.RAPM & "  " _
            & UC4.DecPM & "  " & UC4.Mag & "  " & UC4.SeqNum & "  " & UC4.Flags
    End Function

    ''' <summary>
    ''' Loads the fixed-width text file into UCAC4Pre, one 242-character line per record, and
    ''' returns the record count worked out from the file size.
    ''' </summary>
    Private Shared Function ReadUCAC4Prerelease(ByVal FileName As String, ByRef UCAC4Pre() As UCAC4PreType) As Integer
        Dim i, n As Integer
        Dim c(300) As Char
        Dim s As String
        Dim U As UCAC4PreType

        Dim F As String = DirectoryUCAC4Pre & FileName
        Dim Fo As New System.IO.FileInfo(F)
        ' Division here gives a Double that is rounded to the nearest Integer on assignment, so
        ' this count depends on the file length being a multiple of 242.
        Dim NumCat As Integer = Fo.Length / 242

        ' ReDim to NumCat gives NumCat+1 slots; the loop only fills indexes 0 to NumCat-1.
        ReDim UCAC4Pre(NumCat)

        n = NumCat

        'The old ucac4 files are too big
        If (File.Exists(F) = True) Then

            ' Opening through File.Open without a share or access argument requests read and write
            ' access to the file.
            Dim br As New System.IO.BinaryReader(File.Open(F, System.IO.FileMode.Open))
            Try


                For i = 0 To NumCat - 1

                    ' ReadChars uses BinaryReader's default UTF-8 decoding, which gives one
                    ' character per byte for plain ASCII lines, keeping the column positions below
                    ' aligned.
                    c = br.ReadChars(242)
                    s = New String(c)
                    ' Each field is a column range of the line, and the string result is
                    ' implicitly converted to Integer when stored.
                    U.RAmAS = StringLib.Extract(s, 1, 10)
                    U.DecmAS = StringLib.Extract(s, 11, 21)
                    U.UCAC4mMag = StringLib.Extract(s, 22, 27)
                    U.ApmMag = StringLib.Extract(s, 28, 34)
                    U.ObTypeFlag = StringLib.Extract(s, 40, 41)       'Don't Use. Usually no data
                    U.DoubleStarFlag = StringLib.Extract(s, 42, 44)   'Don't Use. Usually no data
                    U.CatFlag = StringLib.Extract(s, 64, 65)       'Don't Use. Mostly no data
                    U.RAPM = StringLib.Extract(s, 78, 84)
                    U.DecPM = StringLib.Extract(s, 85, 91)
                    U.ID2MASS = StringLib.Extract(s, 102, 112)
                    U.Jmag = StringLib.Extract(s, 113, 118)
                    U.Hmag = StringLib.Extract(s, 119, 124)
                    U.Kmag = StringLib.Extract(s, 125, 130)
                    U.Bmag = StringLib.Extract(s, 149, 154)
                    U.Vmag = StringLib.Extract(s, 155, 160)
                    U.gmag = StringLib.Extract(s, 161, 166)
                    U.rmag = StringLib.Extract(s, 167, 172)
                    U.imag = StringLib.Extract(s, 173, 178)
                    U.HipCat = StringLib.Extract(s, 207, 208)
                    U.TyCat = StringLib.Extract(s, 209, 210)
                    U.AC2000 = StringLib.Extract(s, 211, 212)
                    U.AGK2Bonn = StringLib.Extract(s, 213, 214)
                    U.AGK2Ham = StringLib.Extract(s, 215, 216)
                    U.ZA = StringLib.Extract(s, 217, 218)
                    U.BY = StringLib.Extract(s, 219, 220)
                    U.Lick = StringLib.Extract(s, 221, 222)
                    U.NPM = StringLib.Extract(s, 223, 224)
                    U.SPM = StringLib.Extract(s, 225, 226)
                    U.LEDAMatch = StringLib.Extract(s, 227, 229)
                    U.ExtendedSource = StringLib.Extract(s, 230, 232)
                    U.MPOS = StringLib.Extract(s, 233, 242)
                    UCAC4Pre(i) = U

                Next

            Catch ex As Exception

                ' A read error only shows a message; the records already stored stay in UCAC4Pre
                ' and the function still returns the size-based count.
                MsgBox("Unable to read " & F)
            Finally
                br.Close()
            End Try

        End If
        ' n is set from the file size before reading, so it does not reflect how many records were
        ' actually parsed.
        ReadUCAC4Prerelease = n

    End Function

    ''' <summary>
    ''' Str puts a leading space on positive numbers, which Trim removes, and the loop pads to at
    ''' least three digits: 5 gives "Z005", 123 gives "Z123".
    ''' </summary>
    Private Shared Function GetUCAC4PreFileName(ByVal Num As Integer) As String
        Dim Num0 As String
        Dim Temp As String
        Num0 = Trim(Str(Num))
        Do Until Len(Num0) > 2
            Num0 = "0" & Num0
        Loop
        Temp = "Z" & Num0
        GetUCAC4PreFileName = Temp
    End Function

    ''' <summary>
    ''' Same padding as GetUCAC4PreFileName plus the ".UC4" extension, so zone 7 maps to "Z007.UC4".
    ''' </summary>
    Private Shared Function GetUC4FileName(ByVal Num As Integer) As String
        Dim Num0 As String
        Dim Temp As String
        Num0 = Trim(Str(Num))
        Do Until Len(Num0) > 2
            Num0 = "0" & Num0
        Loop
        Temp = "Z" & Num0 & ".UC4"
        GetUC4FileName = Temp
    End Function

    ''' <summary>
    ''' Arrays are reference types, so sorting through the ByVal parameter still reorders the
    ''' caller's array in place.
    ''' </summary>
    Private Shared Sub SortRAUC4(ByVal UC4() As UC4Type, ByVal NumCat As Integer)
        ' Sorts catalog in ascending RA by shell sort (DES).
        Dim I, J, K As Long
        Dim CTemp As UC4Type

        ' The gap starts at half the count and shrinks by a factor of 1.3, truncated; for NumCat
        ' 10 the gaps are 5, 3, 2, 1 and then 0 ends the loop.
        K = NumCat \ 2
        Do While K <> 0
            For J = K To NumCat - 1
                I = J - K
                Do While I >= 0
                    If UC4(I).RAmAS > UC4(I + K).RAmAS Then
                        CTemp = UC4(I)
                        UC4(I) = UC4(I + K)
                        UC4(I + K) = CTemp
                        ' At gap 1 a swapped record keeps moving left like an insertion sort,
                        ' which makes the final pass leave the array fully ordered; at larger gaps
                        ' only one compare-and-swap is done per J.
                        If K = 1 And I > 0 Then I = I - 1 Else I = -1
                    Else
                        I = -1
                    End If
                Loop
            Next J
            K = Int(K / 1.3)
        Loop

    End Sub

    ''' <summary>
    ''' Same gap sequence and final insertion pass as SortRAUC4, ordering by ascending Mag so that
    ''' the brightest stars come first.
    ''' </summary>
    Shared Sub SortUC4byMag(ByVal UC4() As UC4Type, ByVal NumCat As Integer)
        ' Sorts catalog by brighness by shell sort (DES).
        Dim I, J, K As Long
        Dim CTemp As UC4Type

        K = NumCat \ 2
        Do While K <> 0
            For J = K To NumCat - 1
                I = J - K
                Do While I >= 0
                    If UC4(I).Mag > UC4(I + K).Mag Then
                        CTemp = UC4(I)
                        UC4(I) = UC4(I + K)
                        UC4(I + K) = CTemp
                        If K = 1 And I > 0 Then I = I - 1 Else I = -1
                    Else
                        I = -1
                    End If
                Loop
            Next J
            K = Int(K / 1.3)
        Loop

    End Sub

    ''' <summary>
    ''' FilePut with record number -1 writes each structure at the current position, one after
    ''' another, giving the NumRec×20-byte layout that the BinaryReader-based readers expect.
    ''' </summary>
    Private Shared Sub WriteUC4File(ByVal FileName As String, ByRef UC4() As UC4Type, ByVal NumRec As Integer)
        Dim i As Integer
        Dim FNumber As Integer = FreeFile()
        Dim F As String = KeplerDirectory & DirectoryUC4 & FileName
        FileOpen(FNumber, F, OpenMode.Binary, OpenAccess.Write, OpenShare.Default, -1)
        For i = 0 To NumRec - 1
            FilePut(FNumber, UC4(i), -1)
        Next
        FileClose(FNumber)
    End Sub

    ''' <summary>
    ''' Same sequential write as WriteUC4File, but into the Mag14 folder.
    ''' </summary>
    Private Shared Sub WriteUC4Mag14File(ByVal FileName As String, ByRef UC4Mag14() As UC4Type, ByVal NumRec As Integer)
        Dim i As Integer
        Dim FNumber As Integer = FreeFile()
        Dim F As String = KeplerDirectory & DirUC4Mag14 & FileName
        FileOpen(FNumber, F, OpenMode.Binary, OpenAccess.Write, OpenShare.Default, -1)
        For i = 0 To NumRec - 1
            FilePut(FNumber, UC4Mag14(i), -1)
        Next
        FileClose(FNumber)
    End Sub

    ''' <summary>
    ''' Reads a whole zone file into UC4 and returns its record count; for example, a 2,000,000-byte
    ''' file gives 100,000 records.
    ''' </summary>
    Shared Function ReadUC4File(ByVal FileName As String, ByRef UC4() As UC4Type) As Integer

        Dim NumCat, i As Integer
        Dim U As UC4Type

        Dim F As String = KeplerDirectory & DirectoryUC4 & FileName
        Dim Fo As New System.IO.FileInfo(F)

        NumCat = CInt(Fo.Length / NumBytesPerUC4)

        ' ReDim leaves one spare slot past the last record read.
        ReDim UC4(NumCat)

        ' Read UC4 file into memory
        Dim Fstream As New FileStream(F, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(Fstream)
        br.BaseStream.Seek(0, SeekOrigin.Begin)

        ' Mag = 0.001 mag.
        For i = 0 To NumCat - 1

            ' The field order and sizes must match WriteUC4Record exactly, since the file has no
            ' headers or separators.
            U.SeqNum = br.ReadInt32
            U.RAmAS = br.ReadInt32
            U.DecmAS = br.ReadInt32
            U.Mag = br.ReadInt16
            U.RAPM = br.ReadInt16
            U.DecPM = br.ReadInt16
            U.Flags = br.ReadInt16
            UC4(i) = U

        Next

        br.Close()
        Fstream.Close()

        ReadUC4File = NumCat

    End Function

    ''' <summary>
    ''' Same whole-file read as ReadUC4File, taken from the Mag14 folder.
    ''' </summary>
    Shared Function ReadUC4Mag14File(ByVal FileName As String, ByRef UC4Mag14() As UC4Type) As Integer

        Dim NumCat, i As Integer
        Dim U As UC4Type

        Dim F As String = KeplerDirectory & DirUC4Mag14 & FileName
        Dim Fo As New System.IO.FileInfo(F)

        NumCat = CInt(Fo.Length / NumBytesPerUC4)

        ReDim UC4Mag14(NumCat)

        ' Read UC4 file into memory
        Dim Fstream As New FileStream(F, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(Fstream)
        br.BaseStream.Seek(0, SeekOrigin.Begin)

        ' Mag = 0.001 mag.
        For i = 0 To NumCat - 1

            U.SeqNum = br.ReadInt32
            U.RAmAS = br.ReadInt32
            U.DecmAS = br.ReadInt32
            U.Mag = br.ReadInt16
            U.RAPM = br.ReadInt16
            U.DecPM = br.ReadInt16
            U.Flags = br.ReadInt16
            UC4Mag14(i) = U

        Next

        br.Close()
        Fstream.Close()

        ReadUC4Mag14File = NumCat

    End Function

    ''' <summary>
    ''' Reads the inclusive record range Rec0 to Rec1 of one zone file and packs the records with
    ''' Mag at or below MagLim at the front of UC4, returning how many were kept.
    ''' </summary>
    Shared Function ReadUC4Records(ByVal FileName As String, _
            ByRef UC4() As UC4Type, _
            ByVal Rec0 As Integer, ByVal Rec1 As Integer, _
            Optional ByVal MagLim As Integer = 99999) As Integer
        ' Records at corners have to be included elswhere.
        Dim NumRead, NumCat, i, m As Integer
        Dim Rec0a, Rec1a As Integer
        Dim U As UC4Type
        Dim F As String = KeplerDirectory & DirectoryUC4 & FileName
        ' A limit of 14000 or brighter switches to the Mag14 copy of the same zone file.
        If MagLim <= 14000 Then F = KeplerDirectory & DirUC4Mag14 & FileName
        Dim Fo As New System.IO.FileInfo(F)

        NumCat = CInt(Fo.Length / NumBytesPerUC4)
        Rec0a = Rec0
        Rec1a = Rec1

        ' The clamps run in order: first the top end is brought into the file, then the start is
        ' kept no later than the end, then it is raised to zero. For 1000 records, Rec0 -3 and
        ' Rec1 1200 become 0 and 999; an empty file ends with m = 0.
        If Rec1a > NumCat - 1 Then Rec1a = NumCat - 1
        If Rec0a > Rec1a Then Rec0a = Rec1a
        If Rec0a < 0 Then Rec0a = 0

        m = Rec1a - Rec0a + 1

        ' ReDim to m gives m+1 slots, so the array is never empty even when nothing is read.
        ReDim UC4(m)

        ' Read UC4 file into memory
        Dim Fstream As New FileStream(F, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(Fstream)
        ' Seeking to Rec0a*20 bytes puts the reader at the first wanted record.
        br.BaseStream.Seek(Rec0a * NumBytesPerUC4, SeekOrigin.Begin)

        NumRead = 0

        ' Mag = 0.001 mag.
        For i = 0 To m - 1
            U.SeqNum = br.ReadInt32
            U.RAmAS = br.ReadInt32
            U.DecmAS = br.ReadInt32
            U.Mag = br.ReadInt16
            U.RAPM = br.ReadInt16
            U.DecPM = br.ReadInt16
            U.Flags = br.ReadInt16
            ' Records over the limit are skipped without advancing NumRead, so kept records stay
            ' contiguous.
            If U.Mag <= MagLim Then
                UC4(NumRead) = U
                NumRead = NumRead + 1
            End If
        Next

        br.Close()
        Fstream.Close()

        ReadUC4Records = NumRead

    End Function

    ''' <summary>
    ''' Reads one record by seeking straight to RecNum*20; an out-of-range RecNum exits early and
    ''' returns a structure with every field zero.
    ''' </summary>
    Shared Function ReadUC4Record(ByVal FileName As String, ByVal RecNum As Integer) As UC4Type
        Dim NumCat As Integer
        Dim U As UC4Type

        Dim F As String = KeplerDirectory & DirectoryUC4 & FileName
        Dim Fo As New System.IO.FileInfo(F)

        NumCat = CInt(Fo.Length / NumBytesPerUC4)
        If RecNum < 0 Or RecNum > NumCat - 1 Then Exit Function

        ' Read UC4 file into memory
        Dim Fstream As New FileStream(F, FileMode.Open, FileAccess.Read)
        Dim br As New BinaryReader(Fstream)
        br.BaseStream.Seek(RecNum * NumBytesPerUC4, SeekOrigin.Begin)

        U.SeqNum = br.ReadInt32
        U.RAmAS = br.ReadInt32
        U.DecmAS = br.ReadInt32
        U.Mag = br.ReadInt16
        U.RAPM = br.ReadInt16
        U.DecPM = br.ReadInt16
        U.Flags = br.ReadInt16

        br.Close()
        Fstream.Close()
        ReadUC4Record = U

    End Function

    ''' <summary>
    ''' Overwrites one record in place. Opening in Open mode with write access leaves the file
    ''' length and the other records untouched, and out-of-range record numbers are ignored.
    ''' </summary>
    Private Shared Sub WriteUC4Record(ByVal FileName As String, ByVal RecNum As Integer, ByVal UC4 As UC4Type)
        Dim NumCat As Integer
        Dim F As String = KeplerDirectory & DirectoryUC4 & FileName
        Dim Fo As New System.IO.FileInfo(F)

        NumCat = CInt(Fo.Length / NumBytesPerUC4)
        If RecNum < 0 Or RecNum > NumCat - 1 Then Exit Sub

        ' Write record into UC4 file
        Dim Fstream As New FileStream(F, FileMode.Open, FileAccess.Write)
        Dim bw As New BinaryWriter(Fstream)
        bw.BaseStream.Seek(RecNum * NumBytesPerUC4, SeekOrigin.Begin)

        ' BinaryWriter writes Integers as 4 bytes and Shorts as 2 bytes, matching the 20-byte
        ' layout that the readers decode.
        bw.Write(UC4.SeqNum)
        bw.Write(UC4.RAmAS)
        bw.Write(UC4.DecmAS)
        bw.Write(UC4.Mag)
        bw.Write(UC4.RAPM)
        bw.Write(UC4.DecPM)
        bw.Write(UC4.Flags)

        bw.Close()
        Fstream.Close()

    End Sub

    ''' <summary>
    ''' Binary search over records sorted by ascending RAmAS, as SortRAUC4 leaves them. It returns
    ''' an index at or beside the boundary for the target RA, not necessarily the first record above
    ''' it.
    ''' </summary>
    Private Shared Function FindUC4IndexInRA(ByVal UC4() As UC4Type, ByVal NumRec As Long, ByVal RAmAS As Double) As Integer
        Dim i, j, k As Integer
        Dim Found As Boolean
        ' 24*3600*1000*15 = 1,296,000,000 milliarcseconds, a full 360 degrees, which still fits in
        ' an Integer.
        Dim Max As Integer = 24 * 3600 * 1000 * 15

        If RAmAS >= Max Then Return NumRec - 1
        If RAmAS = 0 Then Return 0
        j = 0
        k = NumRec - 1
        i = NumRec / 2
        Do Until Found
            If UC4(i).RAmAS > RAmAS Then
                k = i
                ' The division gives a Double that is rounded to the nearest even on assignment,
                ' so the midpoint can round up or down; the search stops once it lands on either
                ' bracket end.
                i = (j + k) / 2
                If i = k Or i = j Then Found = True
            Else
                ' Equal RA values move the lower bound up, so a run of ties leaves the result at
                ' its high side.
                j = i
                i = (j + k) / 2
                If i = k Or i = j Then Found = True
            End If
        Loop

        Return i
    End Function

    ''' <summary>
    ''' Same search as FindUC4IndexInRA, used on arrays read from the Mag14 folder.
    ''' </summary>
    Private Shared Function FindUC4Mag14IndexInRA(ByVal UC4Mag14() As UC4Type, ByVal NumRec As Long, ByVal RAmAS As Double) As Integer
        Dim i, j, k As Integer
        Dim Found As Boolean
        Dim Max As Integer = 24 * 3600 * 1000 * 15

        If RAmAS >= Max Then Return NumRec - 1
        If RAmAS = 0 Then Return 0
        j = 0
        k = NumRec - 1
        i = NumRec / 2
        Do Until Found
            If UC4Mag14(i).RAmAS > RAmAS Then
                k = i
                i = (j + k) / 2
                If i = k Or i = j Then Found = True
            Else
                j = i
                i = (j + k) / 2
                If i = k Or i = j Then Found = True
            End If
        Loop

        Return i
    End Function

    ''' <summary>
    ''' ReDim sets the 181×361 shape that FileGet fills: 65,341 Integers, or 261,364 bytes. Passing
    ''' False for a dynamic array means the file has no dimension header.
    ''' </summary>
    Private Shared Sub ReadUC4Index(ByRef Index(,) As Integer)
        ReDim Index(180, 360)
        Dim FNumber As Integer = FreeFile()
        Dim F As String = KeplerDirectory & DirectoryUC4 & "Index.UC4"
        FileOpen(FNumber, F, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
        FileGet(FNumber, Index, -1, False, False)
        FileClose(FNumber)
    End Sub

    ''' <summary>
    ''' Same as ReadUC4Index, reading the Index.UC4 file in the Mag14 folder.
    ''' </summary>
    Private Shared Sub ReadUC4Mag14Index(ByRef Mag14Index(,) As Integer)
        ReDim Mag14Index(180, 360)
        Dim FNumber As Integer = FreeFile()
        Dim F As String = KeplerDirectory & DirUC4Mag14 & "Index.UC4"
        FileOpen(FNumber, F, OpenMode.Binary, OpenAccess.Read, OpenShare.Default, -1)
        FileGet(FNumber, Mag14Index, -1, False, False)
        FileClose(FNumber)
    End Sub

    ''' <summary>
    ''' Adds to Cat the stars of one zone between two whole RA degrees. NumCat is a running total
    ''' across calls and grows by every record read, including ones that did not fit in Cat.
    ''' </summary>
    Private Shared Sub ReadUC4SubCat(ByVal Zone As Integer, _
            ByVal RADeg0 As Integer, ByVal RADeg1 As Integer, _
            ByVal MagLim As Integer, ByVal Cat() As UC4Type, _
            ByRef NumCat As Integer)
        Dim F As String
        Dim j, n, Rec0, Rec1 As Integer
        ' A two-slot placeholder; ReadUC4Records resizes it ByRef to fit the range it reads.
        Dim UC4(1) As UC4Type
        ' Only the index needed for this magnitude limit is loaded, and only while its probe entry
        ' is still zero.
        If UC4Index(10, 10) = 0 And MagLim > 14000 Then ReadUC4Index(UC4Index)
        If UC4Mag14Index(10, 10) = 0 And MagLim <= 14000 Then ReadUC4Mag14Index(UC4Mag14Index)

        If MagLim > 14000 Then
            ' Stepping one record before the start entry and one past the end entry widens the
            ' read by a record on each side; the low end is clamped here and the high end inside
            ' ReadUC4Records.
            Rec0 = UC4Index(Zone, RADeg0) - 1
            If Rec0 < 0 Then Rec0 = 0
            Rec1 = UC4Index(Zone, RADeg1) + 1
            F = GetUC4FileName(Zone)
            n = ReadUC4Records(F, UC4, Rec0, Rec1, MagLim)
            For j = 0 To n - 1
                Dim k As Integer = j + NumCat
                ' Records past the end of Cat are dropped, but they are still counted in NumCat
                ' below.
                If k < Cat.Length Then
                    Cat(k) = UC4(j)
                End If
            Next
            NumCat = NumCat + n
        Else
            Rec0 = UC4Mag14Index(Zone, RADeg0) - 1
            If Rec0 < 0 Then Rec0 = 0
            Rec1 = UC4Mag14Index(Zone, RADeg1) + 1
            F = GetUC4FileName(Zone)
            n = ReadUC4Records(F, UC4, Rec0, Rec1, MagLim)
            For j = 0 To n - 1
                Dim k As Integer = j + NumCat
                If k < Cat.Length Then
                    Cat(k) = UC4(j)
                End If
            Next
            NumCat = NumCat + n
        End If
    End Sub

    ''' <summary>
    ''' Fills Cat with up to MaxStars stars within RadRad radians of the given centre, returning the
    ''' count in NumCat. It first finds, for every declination zone, the RA range the field's edge
    ''' touches, reads those ranges into a buffer, and then filters by true angular distance.
    ''' </summary>
    Shared Sub MakeUC4Catalog(ByVal RARad0 As Double, ByVal DecRad0 As Double, _
            ByVal RadRad As Double, ByVal MagLim As Integer, ByVal Cat() As UC4Type, _
            ByRef NumCat As Integer, ByVal MaxStars As Integer)
        Dim j, k, n As Integer
        Dim Theta, Phi, RadT, RARadT, DecRadT, DistRad As Double
        Dim RARadMin(180), RARadMax(180) As Double
        Dim Zone1 As Integer
        Dim RADeg0, RADeg1 As Integer
        Dim Theta0, Dec2T As Double
        Dim Rad As Double
        Dim Center, P1, PTemp1, PTemp2 As MathLib.Vect3
        ' Holds every candidate read from all zones, up to 250,001 records; ReadUC4SubCat drops
        ' any beyond that.
        Dim UC4(250000) As UC4Type


        ' Brings the centre RA into the range 0 to 2π so the later unwrapping can compare against
        ' π.
        If RARad0 >= 2 * Math.PI Then RARad0 = RARad0 - 2 * Math.PI
        If RARad0 < 0 Then RARad0 = RARad0 + 2 * Math.PI

        ' A zone whose minimum still equals its maximum is later treated as untouched by the
        ' field.
        For Zone1 = 1 To 180
            RARadMin(Zone1) = RARad0
            RARadMax(Zone1) = RARad0
        Next

        ' Maximum distance between calculated data points for catalog extraction.
        ' Probably not well tuned.  I'm trying to avoid missing any zones between
        ' the center and the corners, and avoiding blank zones if possible.
        DistRad = 0.005 / RadRad
        ' Spacing points 0.005/RadRad apart in angle keeps neighbours about 0.005 rad apart along
        ' the edge; RadRad 0.5 gives a step of 0.01 and about 629 points, and small fields hit the
        ' 0.05 cap of about 126 points.
        If DistRad > 0.05 Then DistRad = 0.05

        ' Polar angle measured from the north pole, so Dec +90 is 0 and Dec -90 is π.
        Theta0 = Math.PI / 2 - DecRad0

        ' Distance to farthest part of the field-of-view area.
        ' Center of the region
        RARadT = RARad0
        Center = ACT.ThetaPhiToX(Theta0, RARadT)

        Call MathLib.TangentPlane(Center, PTemp1, PTemp2)
        ' Calcuate data points through the region and find max and min RAs in each zone
        For Rad = 0 To 2 * Math.PI Step DistRad
            ' Each edge point is the centre vector plus RadRad times a unit combination of the two
            ' directions from TangentPlane, stepping once around the circle.
            Dim c As Double
            Dim s As Double
            c = Math.Cos(Rad)
            s = Math.Sin(Rad)
            P1.X = Center.X + RadRad * (c * PTemp1.X + s * PTemp2.X)
            P1.Y = Center.Y + RadRad * (c * PTemp1.Y + s * PTemp2.Y)
            P1.Z = Center.Z + RadRad * (c * PTemp1.Z + s * PTemp2.Z)
            Call ACT.XtoThetaPhi(P1, 1, Theta, Phi)
            Dim Phi0 As Double = Phi
            ' Convert Theta, Phi to RA Dec:
            DecRadT = Math.PI / 2 - Theta
            Dec2T = MathLib.RadToDeg(DecRadT)
            ' Zone index is the whole degree of Dec+90: Dec -30.4° gives Int(59.6) = 59, and Dec
            ' +89.5° gives 179.
            Zone1 = Int(Dec2T + 90)
            ' Points more than π from the centre RA are moved by 2π onto the centre's side, so a
            ' field across 0h gives a slightly negative minimum or a maximum above 2π instead of a
            ' near-full circle. For example, centre 0.1 and Phi 6.2 give about -0.083.
            If Math.Abs(Phi0 - RARad0) >= Math.PI Then
                If RARad0 < Math.PI And Phi0 >= Math.PI Then Phi0 = Phi0 - 2 * Math.PI
                If RARad0 >= Math.PI And Phi0 < Math.PI Then Phi0 = Phi0 + 2 * Math.PI
            End If
            RARadMin(Zone1) = Math.Min(RARadMin(Zone1), Phi0)
            RARadMax(Zone1) = Math.Max(RARadMax(Zone1), Phi0)
        Next

        ' Make values of all sets of RAs for all zones that could cross the 
        ' the region celestial poles equal to zero and 2pi.  This includes
        ' the two edges and the two corners.
        RadT = Theta0 - RadRad
        ' A negative value means the circle reaches past the north pole; n counts the whole
        ' degrees beyond it. Theta0 0.05 and RadRad 0.1 overshoot by 2.86°, so zones 179 to 177
        ' are read at every RA.
        If RadT <= 0 Then
            n = Int(-RadT * (180 / Math.PI))
            For j = 0 To n
                Zone1 = 179 - j
                RARadMin(Zone1) = 0
                RARadMax(Zone1) = 2 * Math.PI
            Next
        End If
        ' A field edge that comes within one degree of the pole also opens the top zone to every
        ' RA.
        If MathLib.RadToDeg(Math.Abs(RadT)) <= 1 Then
            RARadMin(179) = 0
            RARadMax(179) = 2 * Math.PI
        End If
        ' The same test at the south pole, opening zones upward from zone 0.
        RadT = Theta0 + RadRad
        If RadT > Math.PI Then
            n = Int((RadT - Math.PI) * (180 / Math.PI))
            For j = 0 To n
                Zone1 = j
                RARadMin(Zone1) = 0
                RARadMax(Zone1) = 2 * Math.PI
            Next
        End If
        If MathLib.RadToDeg(Math.Abs(RadT - Math.PI)) <= 1 Then
            RARadMin(0) = 0
            RARadMax(0) = 2 * Math.PI
        End If

        'The messy algorithm is to account for when the FOV crosses the prime meridian
        For Zone1 = 0 To 179
            ' Three cases are handled: a negative minimum, or a maximum above 2π, is split into
            ' two reads on each side of 0h, while an in-range span needs one read. For example, a
            ' span from -2.86° to 4.58° reads degrees 357 to 360 and 0 to 5.
            If RARadMin(Zone1) <> RARadMax(Zone1) Then
                If RARadMin(Zone1) < 0 Then
                    RADeg0 = Int(360 + MathLib.RadToDeg(RARadMin(Zone1)))
                    RADeg1 = 360
                    Call ReadUC4SubCat(Zone1, RADeg0, RADeg1, MagLim, UC4, k)
                    RADeg0 = 0
                    ' Int then plus one rounds the upper end outward to the next whole degree, and
                    ' 360 is the largest column of the index.
                    RADeg1 = 1 + Int(MathLib.RadToDeg(RARadMax(Zone1)))
                    If RADeg1 > 360 Then RADeg1 = 360
                    Call ReadUC4SubCat(Zone1, RADeg0, RADeg1, MagLim, UC4, k)
                End If
                If RARadMax(Zone1) > 2 * Math.PI Then
                    RADeg0 = Int(MathLib.RadToDeg(RARadMin(Zone1)))
                    RADeg1 = 360
                    Call ReadUC4SubCat(Zone1, RADeg0, RADeg1, MagLim, UC4, k)
                    RADeg0 = 0
                    RADeg1 = 1 + Int(MathLib.RadToDeg(RARadMax(Zone1)) - 360)
                    If RADeg1 > 360 Then RADeg1 = 360
                    Call ReadUC4SubCat(Zone1, RADeg0, RADeg1, MagLim, UC4, k)
                End If
                If RARadMin(Zone1) >= 0 And RARadMax(Zone1) <= 2 * Math.PI Then
                    RADeg0 = Int(MathLib.RadToDeg(RARadMin(Zone1)))
                    RADeg1 = 1 + Int(MathLib.RadToDeg(RARadMax(Zone1)))
                    If RADeg1 > 360 Then RADeg1 = 360
                    Call ReadUC4SubCat(Zone1, RADeg0, RADeg1, MagLim, UC4, k)
                End If
            End If
        Next
        Dim Mas As Double
        Dim distrad1 As Double
        'Now search for stars in the region, which is a circle.
        NumCat = 0
        ' Every buffered star is copied into Cat(NumCat), but NumCat only moves on for stars
        ' inside the radius while under MaxStars, so a rejected star is overwritten by the next
        ' one.
        For j = 0 To System.Math.Min(k - 1, 250000)
            If NumCat < Cat.Length Then
                Cat(NumCat) = UC4(j)
                Mas = UC4(j).RAmAS
                RARadT = MathLib.MasToRad(Mas)
                Mas = UC4(j).DecmAS
                DecRadT = MathLib.MasToRad(Mas)
                ' The distance uses the stored catalog position with no proper motion applied.
                distrad1 = MathLib.ArcLengthRADec(RARad0, DecRad0, RARadT, DecRadT)
                If distrad1 < RadRad And NumCat < MaxStars Then NumCat = NumCat + 1
            End If
        Next

    End Sub

    ''' <summary>
    ''' Stored position only, converted from milliarcseconds with no proper motion.
    ''' </summary>
    Private Shared Sub UC4ToRADecRad(ByVal UC4 As UC4Type, ByRef RARad As Double, ByRef DecRad As Double)
        RARad = MathLib.MasToRad(UC4.RAmAS)
        DecRad = MathLib.MasToRad(UC4.DecmAS)
    End Sub

    Shared Sub UC4ToRad(ByVal UC4 As UC4Type, ByVal Epoch As Double, ByRef RARad As Double, ByRef DecRad As Double)
        'ucac4 PMs don't correct RA as much as it should with large DEC.
        'I do not correct the PM now, but get actual Dec first, 
        'Dec uncorrectedit. Using this Dec, and the uncorrected RA.
        'PM, I find the RA and Dec in radians.
        Dim Lim90 As Double = Math.PI / 2
        ' Proper motions are added as milliarcseconds per year since 2000: DecPM 100 at epoch 2010
        ' moves Dec by 1000 mas, or one arcsecond.
        Dim DeltaEpoch As Double = Epoch - 2000
        Dim Dec2 As Double = UC4.DecmAS + (UC4.DecPM * DeltaEpoch)
        DecRad = (Math.PI / 180) * (Dec2 / (60 * 60 * 1000))
        If DecRad < -Lim90 Then DecRad = -Lim90
        If DecRad > Lim90 Then DecRad = Lim90
        Dim CosDec As Double = Math.Cos(DecRad)
        ' The floor on the cosine keeps the RA correction finite when the corrected Dec is at or
        ' next to a pole.
        If CosDec < 0.00001 Then CosDec = 0.00001
        Dim RA2 As Double = UC4.RAmAS + (UC4.RAPM * DeltaEpoch / CosDec)
        RARad = (Math.PI / 180) * (RA2 / (60 * 60 * 1000))
        ' Wraps the corrected RA back into the range 0 to 2π after the proper motion pushes it
        ' across 0h.
        If RARad < 0 Then RARad = RARad + 2 * Math.PI
        If RARad > 2 * Math.PI Then RARad = RARad - (2 * Math.PI)
    End Sub

    Shared Function FindNearestUC4(ByVal RARad0 As Double, ByVal DecRad0 As Double, ByVal RadRad As Double, _
            ByVal Epoch As Double, ByRef DistAS As Double, Optional ByVal MagLim As Integer = 99999) As UC4Type
        ' Only makes catalog of up to 10000 stars.  If a catalog of this size does not
        ' include an UCAC4 within RadRad, stars in the FOV will be missing.
        Dim Cat(10000) As UC4Type
        ' Cat has 10,001 slots, and MakeUC4Catalog is limited to 10,000 matches.
        Dim NumCat As Integer
        Dim distrad As Double
        Dim i, j As Integer
        Dim RARad1, DecRad1, DistRadMin As Double

        MakeUC4Catalog(RARad0, DecRad0, RadRad, MagLim, Cat, NumCat, 10000)
        j = -1
        ' With no stars in the field, the function returns an all-zero structure and leaves DistAS
        ' unchanged.
        If NumCat = 0 Then Exit Function
        DistRadMin = 1.0E+30
        ' The nearest star is judged by positions corrected to Epoch, even though the field itself
        ' was selected with uncorrected positions.
        For i = 0 To NumCat - 1
            UC4ToRad(Cat(i), Epoch, RARad1, DecRad1)
            distrad = MathLib.ArcLengthRADec(RARad0, DecRad0, RARad1, DecRad1)
            If distrad < DistRadMin Then
                DistRadMin = distrad
                j = i
            End If
        Next
        ' Radians to arcseconds: 1e-5 rad × 180/π × 3600 gives about 2.06 arcseconds.
        DistAS = DistRadMin * (180 / Math.PI) * 3600
        FindNearestUC4 = Cat(j)
    End Function

    ''' <summary>
    ''' True when bit 5 (value 32) of Flags is set.
    ''' </summary>
    Shared Function IsTycho(ByVal UC4 As UC4Type) As Boolean
        Dim AB As Integer
        AB = UC4.Flags And 2 ^ 5
        If AB > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' True when bit 11 (value 2048) of Flags is set.
    ''' </summary>
    Shared Function IsTychoSAO(ByVal UC4 As UC4Type) As Boolean
        Dim AB As Integer
        AB = UC4.Flags And 2 ^ 11
        If AB > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Reads record 0 of each of the 180 zone files to record its first sequence number. This only
    ''' maps correctly if numbers run contiguously and in ascending order from zone 0 to zone 179.
    ''' </summary>
    Private Shared Sub MakeSeqNumIndex()
        Dim i As Integer
        Dim F As String
        Dim U As UC4Type
        For i = 0 To 179
            F = GetUC4FileName(i)
            U = ReadUC4Record(F, 0)
            UC4SeqNum(i) = U.SeqNum
        Next
        UC4SeqNum(180) = MaxUC4SeqNum + 1

    End Sub

    ''' <summary>
    ''' Finds the zone whose range [UC4SeqNum(z), UC4SeqNum(z+1)) holds SeqNum, then reads the
    ''' record at the offset: if zone 3 starts at 1000, SeqNum 1005 is record 5 of Z003.UC4. Numbers
    ''' out of range return an all-zero structure.
    ''' </summary>
    Shared Function ReadUC4RecordBySeqNum(ByVal SeqNum As Integer) As UC4Type
        ' SeqNum is the UC4 catalog number
        If UC4SeqNum(10) = 0 Then MakeSeqNumIndex()
        Dim UC4 As UC4Type
        Dim RecNum, ZoneNum As Integer
        Dim F As String
        Dim Found As Boolean
        If SeqNum < 1 Or SeqNum > MaxUC4SeqNum Then Exit Function
        ZoneNum = -1
        Do While Not Found
            ZoneNum = ZoneNum + 1
            ' The linear scan ends at the latest at zone 179, because the sentinel in entry 180 is
            ' above every accepted SeqNum.
            If SeqNum >= UC4SeqNum(ZoneNum) And SeqNum < UC4SeqNum(ZoneNum + 1) Then Found = True
        Loop
        RecNum = SeqNum - UC4SeqNum(ZoneNum)
        F = GetUC4FileName(ZoneNum)
        UC4 = ReadUC4Record(F, RecNum)
        ReadUC4RecordBySeqNum = UC4
    End Function

    ''' <summary>
    ''' Uses the same zone and offset lookup as ReadUC4RecordBySeqNum, then overwrites that single
    ''' record in place.
    ''' </summary>
    Private Shared Sub WriteUC4RecordBySeqNum(ByVal SeqNum As Integer, ByVal UC4 As UC4Type)
        ' SeqNum is the UC4 catalog number
        If UC4SeqNum(10) = 0 Then MakeSeqNumIndex()
        Dim RecNum, ZoneNum As Integer
        Dim F As String
        Dim Found As Boolean
        If SeqNum < 1 Or SeqNum > MaxUC4SeqNum Then Exit Sub
        ZoneNum = -1
        Do While Not Found
            ZoneNum = ZoneNum + 1
            If SeqNum >= UC4SeqNum(ZoneNum) And SeqNum < UC4SeqNum(ZoneNum + 1) Then Found = True
        Loop
        RecNum = SeqNum - UC4SeqNum(ZoneNum)
        F = GetUC4FileName(ZoneNum)
        WriteUC4Record(F, RecNum, UC4)
    End Sub

End Class
