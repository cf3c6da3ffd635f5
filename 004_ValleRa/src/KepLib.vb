''' <summary>
''' Reads, writes and indexes a star catalog kept as 180 binary zone files of fixed 31-byte records,
''' one file for each one-degree declination band. A zone is chosen with Zone = Int(Dec + 90), and
''' each file is searched as if it were sorted by RA. MakeTycIndex builds a table of record
''' positions for every whole degree of RA in every zone and saves it. ReadTycSubCat then uses that
''' table to read only a slice of a zone file. MakeTycCatalog finds which zones and RA ranges a
''' circle on the sky covers, gathers those slices and keeps the stars inside the radius, and
''' FindNearestTyc picks the closest star after proper motion. The shared tables TycIndex and
''' TycSeqNum are loaded lazily on first use, which is detected by a probe entry still being zero.
''' </summary>
Public Class KepLib
    ''' <summary>
    ''' Field order is the on-disk layout: every reader decodes the fields in exactly this sequence,
    ''' and the widths 4+2+2+1+4+4+4+2+2+2+2+1+1 add up to the 31 bytes per record.
    ''' </summary>
    Public Structure TychoSAOType                           '31 bytes
        Dim SeqNum As Integer                                           '4
        Dim Tyc1 As Short                                               '2
        Dim Tyc2 As Short                                               '2
        Dim Tyc3 As Byte                                                '1
        Dim SAONum As Integer                                           '4
        ''' <summary>
        ''' TycToStrDeg divides by 3,600,000 to get degrees, so positions are in milliarcseconds; a
        ''' full 360 degrees is 1,296,000,000, which still fits in an Integer.
        ''' </summary>
        Dim RAmAS As Integer                                            '4 am=J2000
        Dim DecmAS As Integer                                           '4 am=J2000
        Dim VMag As Short                                               '2
        Dim BMV As Short                                                '2
        Dim RAPM As Short                                               '2 mas/yr * cos(dec)
        Dim DecPM As Short                                              '2 mas/yr
        Dim SpecType As Byte                                            '1
        Dim Flags As Byte                                               '1
    End Structure
    ''' <summary>
    ''' Record counts and seek offsets are all derived from this, so it must match the field widths
    ''' above.
    ''' </summary>
    Public Const NumBytesPerTychoSAO As Integer = 31

    Public Shared NumTycMag10 As Integer
    ''' <summary>
    ''' Entries 0 to 179 hold the first SeqNum of each zone file; entry 180 is set one past
    ''' MaxTycSeqNum so the zone search always has an upper bound.
    ''' </summary>
    Public Shared TycSeqNum(180) As Integer
    Public Shared MaxTycSeqNum = 2432539
    Public Shared TycMag10(1) As TychoSAOType
    ''' <summary>
    ''' Entry (Zone, RA degree) is a record position within that zone's file; loaded from Index.tyc
    ''' on first use by ReadTycSubCat.
    ''' </summary>
    Public Shared TycIndex(180, 360) As Integer
    Public Shared KeplerDirectory = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "Kepler")
    ''' <summary>
    ''' Joined to KeplerDirectory by plain string concatenation, so both slashes are part of the
    ''' constant.
    ''' </summary>
    Const DirectoryTycho As String = "\TychoSAO\"

#Region "Tyc star catalog functions"
    Public Shared Function IsBS(Tyc As TychoSAOType) As Boolean
        Dim Flag As Integer
        ' Only bit 0 of Flags is tested; the other bits are ignored here.
        Flag = Tyc.Flags And 1                                  'Bit 0 = Bright star
        If Flag > 0 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Builds one text line; RA and Dec become degrees rounded to 6 places, e.g. RAmAS 45,000,000
    ''' gives 12.5, and the remaining fields are printed as raw stored integers.
    ''' </summary>
    Public Shared Function TycToStrDeg(Tyc As TychoSAOType) As String
        Dim RADeg, DecDeg As Double
        RADeg = Tyc.RAmAS / (3600.0 * 1000.0)
        DecDeg = Tyc.DecmAS / (3600.0 * 1000.0)
        Return Tyc.SeqNum & "  " & Math.Round(RADeg, 6) & "  " & Math.Round(DecDeg, 6) &
            "  " & CInt(Tyc.RAPM) & "  " & CInt(Tyc.DecPM) &
            "      " & CInt(Tyc.VMag) & "  " & CInt(Tyc.BMV) &
            "  " & CInt(Tyc.Tyc1) & "-" & CInt(Tyc.Tyc2) & "-" & Tyc.Tyc3 &
            "  " & Tyc.SAONum & "  " & Tyc.SpecType & "  " & Tyc.Flags
    End Function

    Public Shared Function GetTycFileName(Zone As Integer) As String
        ' Str puts a leading space before non-negative numbers, which Trim removes; the two pads
        ' then give three digits, so zone 7 becomes Z007.tyc and zone 123 stays Z123.tyc.
        GetTycFileName = Trim(Str(Zone))
        If Len(GetTycFileName) < 3 Then GetTycFileName = "0" & GetTycFileName
        If Len(GetTycFileName) < 3 Then GetTycFileName = "0" & GetTycFileName
        GetTycFileName = "Z" & GetTycFileName & ".tyc"
    End Function

    ''' <summary>
    ''' Comb sort ascending by RAmAS that works in place on the caller's array, since arrays are
    ''' references even when passed ByVal. For NumCat of 0 or 1 the gap starts at 0 and nothing
    ''' happens.
    ''' </summary>
    Public Shared Sub SortRATychoSAO(ByVal Tyc() As TychoSAOType, NumCat As Integer)
        Dim Step1, i, j As Long
        Dim Temp As TychoSAOType
        Step1 = NumCat \ 2
        Do While Step1 <> 0
            i = Step1
            Do While i <= NumCat - 1
                j = i - Step1
                If Tyc(j).RAmAS > Tyc(i).RAmAS Then
                    Temp = Tyc(j)
                    Tyc(j) = Tyc(i)
                    Tyc(i) = Temp
                    ' In the final gap-1 pass, a swap moves i back so the next comparison is j-1
                    ' against j; the swapped record keeps sinking like an insertion sort, so the
                    ' array is fully ordered when the pass ends.
                    If Step1 = 1 Then
                        If j > 0 Then i = j - 1
                    End If
                End If
                i = i + 1
            Loop
            ' The gap shrinks by a factor of 1.3 with truncation, e.g. 100, 76, 58, 44 and so on;
            ' after reaching 1 the next value is 0, which ends the outer loop.
            Step1 = Int(Step1 / 1.3)             'This sequence gives faster times
        Loop
    End Sub

    Public Shared Sub WriteTycFile(ByVal FileName As String, ByRef Tyc() As TychoSAOType, NumRec As Integer)
        Dim Rec, fileno As Integer
        Dim FullFileName As String
        fileno = FreeFile()
        FullFileName = KeplerDirectory & DirectoryTycho & FileName
        ' Records are written back to back with FilePut in binary mode; ReadTycFile expects that
        ' same 31-byte layout.
        FileOpen(fileno, FullFileName, OpenMode.Binary, OpenAccess.Write)
        For Rec = 0 To NumRec - 1
            FilePut(fileno, Tyc(Rec))
        Next
        FileClose(fileno)
    End Sub

    ''' <summary>
    ''' Loads a whole zone file and returns the record count; Tyc is resized here, so callers may
    ''' pass any array.
    ''' </summary>
    Public Shared Function ReadTycFile(ByVal FileName As String, ByRef Tyc() As TychoSAOType) As Integer
        Dim BR As System.IO.BinaryReader
        Dim FS As System.IO.FileStream
        Dim Rec, NumRec As Integer
        Dim Tyc1 As TychoSAOType
        Dim FullFileName As String
        Dim FileI As System.IO.FileInfo
        FullFileName = KeplerDirectory & DirectoryTycho & FileName
        '
        FileI = New System.IO.FileInfo(FullFileName)                            'Retrieve information about the file
        ' The division yields a Double, and assigning it to an Integer rounds it to a whole record
        ' count.
        NumRec = FileI.Length / NumBytesPerTychoSAO                             'Calculate # of records
        ' ReDim to NumRec gives NumRec + 1 elements, so one spare slot follows the last record.
        ReDim Tyc(NumRec)
        '
        FS = New System.IO.FileStream(FullFileName, IO.FileMode.Open, IO.FileAccess.Read)
        BR = New System.IO.BinaryReader(FS)
        BR.BaseStream.Seek(0, System.IO.SeekOrigin.Begin)
        For Rec = 0 To NumRec - 1
            Tyc1.SeqNum = BR.ReadInt32
            Tyc1.Tyc1 = BR.ReadInt16
            Tyc1.Tyc2 = BR.ReadInt16
            Tyc1.Tyc3 = BR.ReadByte
            Tyc1.SAONum = BR.ReadInt32
            Tyc1.RAmAS = BR.ReadInt32
            Tyc1.DecmAS = BR.ReadInt32
            Tyc1.VMag = BR.ReadInt16
            Tyc1.BMV = BR.ReadInt16
            Tyc1.RAPM = BR.ReadInt16
            Tyc1.DecPM = BR.ReadInt16
            Tyc1.SpecType = BR.ReadByte
            Tyc1.Flags = BR.ReadByte
            Tyc(Rec) = Tyc1
        Next
        BR.Close()
        FS.Close()
        ReadTycFile = NumRec
    End Function

    ''' <summary>
    ''' Reads records Rec0 through Rec1 inclusive, clamped to the file, and packs those with VMag
    ''' &lt;= MagLim at the front of Tyc. It returns how many were kept. The default 99999 exceeds
    ''' any Short, so then every record is kept.
    ''' </summary>
    Public Shared Function ReadTycRecords(ByVal FileName As String, ByRef Tyc() As TychoSAOType, Rec0 As Integer, Rec1 As Integer, Optional ByVal MagLim As Integer = 99999) As Integer
        Dim BR As System.IO.BinaryReader
        Dim FS As System.IO.FileStream
        Dim Rec, NumRec, NumRecFile, RecEnd, NumKept As Integer
        Dim Tyc1 As TychoSAOType
        Dim FullFileName As String
        Dim FileI As System.IO.FileInfo
        FullFileName = KeplerDirectory & DirectoryTycho & FileName
        '
        FileI = New System.IO.FileInfo(FullFileName)                            'Retrieve information about the file
        NumRecFile = FileI.Length / NumBytesPerTychoSAO                         'Calculate # of records
        RecEnd = Rec1
        ' Example: with a 500-record file, Rec0 = -1 and Rec1 = 600 become 0 and 499, so 500
        ' records are read.
        If RecEnd > NumRecFile - 1 Then RecEnd = NumRecFile - 1
        ' If the start lies past the end, only the last record is read.
        If Rec0 > RecEnd Then Rec0 = RecEnd
        If Rec0 < 0 Then Rec0 = 0
        NumRec = RecEnd - Rec0 + 1                                          'Number of records to read
        ReDim Tyc(NumRec)
        '
        FS = New System.IO.FileStream(FullFileName, IO.FileMode.Open, IO.FileAccess.Read)
        BR = New System.IO.BinaryReader(FS)
        ' Byte offset of the first wanted record, e.g. Rec0 = 10 starts at byte 310.
        BR.BaseStream.Seek(Rec0 * NumBytesPerTychoSAO, System.IO.SeekOrigin.Begin)
        NumKept = 0
        For Rec = 0 To NumRec - 1
            Tyc1.SeqNum = BR.ReadInt32
            Tyc1.Tyc1 = BR.ReadInt16
            Tyc1.Tyc2 = BR.ReadInt16
            Tyc1.Tyc3 = BR.ReadByte
            Tyc1.SAONum = BR.ReadInt32
            Tyc1.RAmAS = BR.ReadInt32
            Tyc1.DecmAS = BR.ReadInt32
            Tyc1.VMag = BR.ReadInt16
            Tyc1.BMV = BR.ReadInt16
            Tyc1.RAPM = BR.ReadInt16
            Tyc1.DecPM = BR.ReadInt16
            Tyc1.SpecType = BR.ReadByte
            Tyc1.Flags = BR.ReadByte
            If Tyc1.VMag <= MagLim Then
                Tyc(NumKept) = Tyc1
                NumKept = NumKept + 1
            End If
        Next
        BR.Close()
        FS.Close()
        ReadTycRecords = NumKept
    End Function

    ''' <summary>
    ''' Reads the single record at RecNum by seeking to RecNum * 31.
    ''' </summary>
    Public Shared Function ReadTycRecord(ByVal FileName As String, RecNum As Integer) As TychoSAOType
        Dim BR As System.IO.BinaryReader
        Dim FS As System.IO.FileStream
        Dim NumRec As Integer
        Dim Tyc1 As TychoSAOType
        Dim FullFileName As String
        Dim FileI As System.IO.FileInfo
        FullFileName = KeplerDirectory & DirectoryTycho & FileName
        '
        FileI = New System.IO.FileInfo(FullFileName)                            'Retrieve information about the file
        NumRec = FileI.Length / NumBytesPerTychoSAO                             'Calculate # of records
        ' An out-of-range record number returns Nothing, which for this structure is a default
        ' record with every field zero.
        If RecNum < 0 Or RecNum > NumRec - 1 Then Return Nothing
        '
        FS = New System.IO.FileStream(FullFileName, IO.FileMode.Open, IO.FileAccess.Read)
        BR = New System.IO.BinaryReader(FS)
        BR.BaseStream.Seek(RecNum * NumBytesPerTychoSAO, System.IO.SeekOrigin.Begin)
        Tyc1.SeqNum = BR.ReadInt32
        Tyc1.Tyc1 = BR.ReadInt16
        Tyc1.Tyc2 = BR.ReadInt16
        Tyc1.Tyc3 = BR.ReadByte
        Tyc1.SAONum = BR.ReadInt32
        Tyc1.RAmAS = BR.ReadInt32
        Tyc1.DecmAS = BR.ReadInt32
        Tyc1.VMag = BR.ReadInt16
        Tyc1.BMV = BR.ReadInt16
        Tyc1.RAPM = BR.ReadInt16
        Tyc1.DecPM = BR.ReadInt16
        Tyc1.SpecType = BR.ReadByte
        Tyc1.Flags = BR.ReadByte
        BR.Close()
        FS.Close()
        Return Tyc1
    End Function

    ''' <summary>
    ''' Binary search in an array ordered by RAmAS for where a target RA falls. The answer can be
    ''' the record just below or just above the target, so callers widen the range by one record.
    ''' Example with RAs 10, 20, 30, 40: a target of 25 returns index 2 (RA 30), while a target of
    ''' 15 returns index 0 (RA 10).
    ''' </summary>
    Public Shared Function FindTycIndexInRA(ByVal Tyc() As TychoSAOType, NumRec As Long, ByVal RAmAS As Double) As Integer
        Dim Done As Boolean
        Dim RA0mAS As Integer
        Dim RAmASi, iLo, iHi, i As Integer
        '
        RA0mAS = 360 * 3600 * 1000
        ' Shortcuts: a target at or past 360 degrees maps to the last record, and zero maps to the
        ' first.
        If RAmAS >= RA0mAS Then Return NumRec - 1
        If RAmAS = 0.0 Then Return 0
        '
        iLo = 0
        iHi = NumRec - 1
        i = Math.Round(NumRec / 2)
        '
        Done = False
        Do Until Done
            RAmASi = Tyc(i).RAmAS
            If RAmASi > RAmAS Then                                              'Change top search point
                iHi = i
                ' Math.Round rounds halves to even, so a midpoint such as 1.5 becomes 2; the loop
                ' ends once the midpoint hits either bracket end.
                i = Math.Round((iLo + iHi) / 2)
                If i = iHi Or i = iLo Then Done = True
            Else                                                                'Change low search point
                iLo = i
                i = Math.Round((iLo + iHi) / 2)
                If i = iHi Or i = iLo Then Done = True
            End If
        Loop
        Return i
    End Function

    ''' <summary>
    ''' For every zone, reads the file and records the search position of each whole RA degree 0 to
    ''' 360, then saves the 181 x 361 table as Index.tyc. Row 180 is never filled and stays zero.
    ''' </summary>
    Public Shared Sub MakeTycIndex()
        Dim FileName As String
        Dim FileNum As Integer
        Dim TycFileName As String
        Dim NumRec, Deg1, Zone, Index As Integer
        Dim RADeg0mAS As Double
        Dim Index0(180, 360) As Integer
        Dim Tyc(1) As TychoSAOType
        '
        For Zone = 0 To 179
            FileName = GetTycFileName(Zone)
            NumRec = ReadTycFile(FileName, Tyc)
            For Deg1 = 0 To 360
                ' 360 * 3600 * 1000 = 1,296,000,000, so this Integer product stays below the 2^31
                ' limit.
                RADeg0mAS = Deg1 * 3600 * 1000
                Index = FindTycIndexInRA(Tyc, NumRec, RADeg0mAS)
                Index0(Zone, Deg1) = Index
            Next
        Next
        '
        FileNum = FreeFile()
        TycFileName = KeplerDirectory & DirectoryTycho & "Index.tyc"
        FileOpen(FileNum, TycFileName, OpenMode.Binary, OpenAccess.Write)
        ' FilePut writes the whole array; ReadTycIndex must read it back into an array of the same
        ' 181 x 361 shape.
        FilePut(FileNum, Index0)
        FileClose(FileNum)
    End Sub

    Public Shared Sub ReadTycIndex(ByRef Index As Integer(,))
        Dim FileNum As Integer
        Dim TycFileName As String
        '
        ReDim Index(180, 360)
        '
        FileNum = FreeFile()
        TycFileName = KeplerDirectory & DirectoryTycho & "Index.tyc"
        FileOpen(FileNum, TycFileName, OpenMode.Binary, OpenAccess.Read)
        FileGet(FileNum, Index)
        FileClose(FileNum)
    End Sub

    ''' <summary>
    ''' Appends the stars of one zone between two RA degrees, brighter than MagLim, to Cat starting
    ''' at NumCat. NumCat grows by every record kept, while copies past the end of Cat are dropped.
    ''' </summary>
    Public Shared Sub ReadTycSubCat(Zone As Integer, RADeg0 As Integer, RADeg1 As Integer,
                                    MagLim As Integer, Cat() As TychoSAOType, ByRef NumCat As Integer)
        Dim FileName As String
        Dim Cat1(1) As TychoSAOType
        Dim NumCat1 As Integer
        Dim CatIndex, Rec0, Rec1 As Integer
        '
        If TycIndex(10, 10) = 0 Then ReadTycIndex(TycIndex)                      'Retrieve index if not read in yet
        '
        Rec0 = TycIndex(Zone, RADeg0) - 1
        If Rec0 < 0 Then Rec0 = 0
        Rec1 = TycIndex(Zone, RADeg1) + 1
        FileName = GetTycFileName(Zone)
        '
        NumCat1 = ReadTycRecords(FileName, Cat1, Rec0, Rec1, MagLim)
        '
        For i = 0 To NumCat1 - 1
            CatIndex = i + NumCat
            If CatIndex < Cat.Length Then Cat(i + NumCat) = Cat1(i)
        Next
        '
        NumCat = NumCat + NumCat1
    End Sub

    ''' <summary>
    ''' Collects the stars within RadRad of the centre: it traces the circle's perimeter to find
    ''' each zone's RA span, reads those spans into Cat1 and then filters by true distance. Cat is
    ''' filled up to MaxStars, and NumCat returns the count.
    ''' </summary>
    Public Shared Sub MakeTycCatalog(ByVal RARad0 As Double, ByVal DecRad0 As Double, ByVal RadRad As Double, ByVal MagLim As Integer, ByVal Cat() As TychoSAOType, ByRef NumCat As Integer, ByVal MaxStars As Integer)
        Dim Dist As Double
        Dim Cat1(300000) As TychoSAOType
        Dim NumCat1 As Integer
        Dim StarRARad As Double                 'RA of the star being examined
        Dim StarDecRad As Double                'Dec of the star being examined
        Dim ZoneRADegMin As Integer             'Zone being examined min RA
        Dim ZoneRADegMax As Integer             'Zone being examined max RA
        Dim ZoneRARadMin(180), ZoneRARadMax(180) As Double
        Dim AngleStepRad As Double, j As Integer
        Dim Zone As Integer, Dec As Double, RARad As Double
        Dim ControlPt As Double
        Dim ControlPnt1 As MathLib.Vect3
        Dim GammaRad As Double, DecRad As Double
        Dim X, Y, Z As MathLib.Vect3
        Dim Theta1, Phi1 As Double
        Dim CosAngle, SinAngle As Double
        '
        'Coordinate system:  X is along DecRad0, PhiRad0.  Y is in the DecRad0 plane, 90 degrees East
        '  of North.  Z corresponds to the direction to the center of the pole.
        'Animation coordinates: Theta (0 to PI) is measured from the North pole toward PhiRad0
        '  Phi (0 to 2 PI) is measured counterclockwise from PhiRad0.
        '
        '  Set up array with the East-West limits for each zone
        'First make sure RA0 is legitimate  (non-negative between 0 and 2 PI)
        If RARad0 >= 2 * Math.PI Then RARad0 = RARad0 - 2 * Math.PI     'Put in legitimate range
        ' A single shift of 2 PI is applied, so the input is expected to lie within one turn of
        ' the 0 to 2 PI range.
        If RARad0 < 0 Then RARad0 = RARad0 + 2 * Math.PI
        'Find minimum and maximum RA for each zone
        For Zone = 1 To 180                                             'Start all zones out the same
            ZoneRARadMin(Zone) = RARad0
            ZoneRARadMax(Zone) = RARad0
        Next
        ' The perimeter step keeps point spacing near 0.005 rad but is capped at 0.05 rad. RadRad
        ' = 0.01 gives the cap, about 126 points; RadRad = 1 gives about 1257 points.
        AngleStepRad = 0.005 / RadRad                                   'Angular step around the perimeter
        If AngleStepRad > 0.05 Then AngleStepRad = 0.05
        Dim AngleRad As Double
        '---------------------------------------------------------------------------------
        '  Find min and max for each zone around the perimeter.
        GammaRad = Math.PI / 2 - DecRad0                        'Gamma = ang from pole to star center in animation coords
        RARad = RARad0
        X = ACT.ThetaPhiToX(GammaRad, RARad)             'Star's location vector
        MathLib.TangentPlane(X, Y, Z)                       'Tangent plane vectors at center of star.
        For AngleRad = 0 To 2 * Math.PI Step AngleStepRad
            CosAngle = Math.Cos(AngleRad)
            SinAngle = Math.Sin(AngleRad)
            ' Each perimeter point is the centre vector offset by RadRad along direction AngleRad
            ' within the tangent plane spanned by Y and Z.
            ControlPnt1.X = X.X + RadRad * (CosAngle * Y.X + SinAngle * Z.X)
            ControlPnt1.Y = X.Y + RadRad * (CosAngle * Y.Y + SinAngle * Z.Y)
            ControlPnt1.Z = X.Z + RadRad * (CosAngle * Y.Z + SinAngle * Z.Z)
            '
            ACT.XtoThetaPhi(ControlPnt1, 1, Theta1, Phi1)
            ControlPt = Phi1
            DecRad = Math.PI / 2 - Theta1              'Dec position in radians
            Dec = MathLib.RadToDeg(DecRad)
            ' Same zone rule as the files: Dec -89.5 gives zone 0 and Dec 30.2 gives zone 120.
            Zone = Int(Dec + 90)
            ' Keep RA continuous across RA = 0. Near the seam a perimeter point is moved by 2 PI,
            ' so ZoneRARadMin can go below 0 and ZoneRARadMax above 2 PI; the zone loop below
            ' splits those ranges.
            If Math.Abs(ControlPt - RARad0) >= Math.PI Then
                ' Example: with RARad0 = 0.1, a point at 6.2 rad becomes about -0.083 rad, so it
                ' stays on the near side of the centre.
                If RARad0 < Math.PI And ControlPt >= Math.PI Then ControlPt = ControlPt - 2 * Math.PI
                If RARad0 >= Math.PI And ControlPt < Math.PI Then ControlPt = ControlPt + 2 * Math.PI
            End If
            ZoneRARadMin(Zone) = Math.Min(ZoneRARadMin(Zone), ControlPt)  'Find any smaller and greater
            ZoneRARadMax(Zone) = Math.Max(ZoneRARadMax(Zone), ControlPt)  '  RA's.
        Next
        '
        'Code to fill in zones around the north or south poles.
        ControlPt = GammaRad - RadRad                'Location of a point other than the R-A0 point.
        ' A negative value means the circle passes over the north pole; ZoneMax is how many
        ' degrees past it. For example, centre Dec 85 with radius 10 degrees gives 5, so zones 179
        ' down to 174 get the full RA range.
        If ControlPt <= 0 Then                                         '  Adjusted as far as possible to the North.
            Dim ZoneMax As Integer
            ZoneMax = Int(-ControlPt * (180 / Math.PI))
            For j = 0 To ZoneMax                                     'North Zones will need to be searched
                Zone = 179 - j
                ZoneRARadMin(Zone) = 0                        'Fill in zones around the North Pole
                ZoneRARadMax(Zone) = 2 * Math.PI
            Next
        End If
        ' A perimeter within 1 degree of the pole also makes the whole polar zone 179 searched.
        If MathLib.RadToDeg(Math.Abs(ControlPt)) <= 1 Then
            ZoneRARadMin(179) = 0                                       'Show core needs to be searched
            ZoneRARadMax(179) = 2 * Math.PI
        End If
        '
        ControlPt = GammaRad + RadRad               'Location of a point other than the R-A0 point.
        If ControlPt > Math.PI Then                                      '  Adjusted as far as possible to the South.
            Dim ZoneMax As Integer
            ' Mirror of the north case: the number of degrees the circle extends past the south
            ' pole, so zones 0 to ZoneMax get the full RA range.
            ZoneMax = Int((ControlPt - Math.PI) * (180 / Math.PI))
            For j = 0 To ZoneMax
                Zone = j
                ZoneRARadMin(Zone) = 0                        'Fill in zones around the South Pole
                ZoneRARadMax(Zone) = 2 * Math.PI
            Next
        End If
        If MathLib.RadToDeg(Math.Abs(ControlPt - Math.PI)) <= 1 Then
            ZoneRARadMin(0) = 0                                         'Show core needs to be searched
            ZoneRARadMax(0) = 2 * Math.PI
        End If
        '
        '  If Zone = 0 has an RA of 0 t0 2.Pi, then the southern core is involved.
        '
        For Zone = 0 To 179
            ' Zones the perimeter never touched still have ZoneRARadMin = ZoneRARadMax = RARad0 and
            ' are skipped.
            If ZoneRARadMin(Zone) <> ZoneRARadMax(Zone) Then            'Check for special case
                ' The span wraps below RA 0 and is read in two pieces. Example: a minimum of -0.1
                ' rad (-5.73 degrees) reads degrees 354 to 360, then 0 to one past the maximum.
                If ZoneRARadMin(Zone) < 0 Then
                    ZoneRADegMin = Int(360 + MathLib.RadToDeg(ZoneRARadMin(Zone)))
                    ZoneRADegMax = 360
                    ReadTycSubCat(Zone, ZoneRADegMin, ZoneRADegMax, MagLim, Cat1, NumCat1)
                    ZoneRADegMin = 0
                    ZoneRADegMax = 1 + Int(MathLib.RadToDeg(ZoneRARadMax(Zone)))    'ZoneRARadMax could be too large
                    If ZoneRADegMax > 360 Then ZoneRADegMax = 360           'Fix if needed
                    ReadTycSubCat(Zone, ZoneRADegMin, ZoneRADegMax, MagLim, Cat1, NumCat1)
                End If

                ' The span wraps above 2 PI: read from the minimum up to 360, then from 0 up to
                ' one past the overflow.
                If ZoneRARadMax(Zone) > 2 * Math.PI Then
                    ZoneRADegMin = Int(MathLib.RadToDeg(ZoneRARadMin(Zone)))
                    ZoneRADegMax = 360
                    ReadTycSubCat(Zone, ZoneRADegMin, ZoneRADegMax, MagLim, Cat1, NumCat1)
                    ZoneRADegMin = 0
                    ZoneRADegMax = 1 + Int(MathLib.RadToDeg(ZoneRARadMax(Zone)) - 360)  'ZoneRARadMax could extend around RA=0
                    If ZoneRADegMax > 360 Then ZoneRADegMax = 360
                    ReadTycSubCat(Zone, ZoneRADegMin, ZoneRADegMax, MagLim, Cat1, NumCat1)
                End If

                If ZoneRARadMin(Zone) >= 0 And ZoneRARadMax(Zone) <= 2 * Math.PI Then
                    ZoneRADegMin = Int(MathLib.RadToDeg(ZoneRARadMin(Zone)))
                    ' Int truncates, so one degree is added to the upper bound to cover the
                    ' fractional part.
                    ZoneRADegMax = 1 + Int(MathLib.RadToDeg(ZoneRARadMax(Zone)))
                    If ZoneRADegMax > 360 Then ZoneRADegMax = 360
                    ReadTycSubCat(Zone, ZoneRADegMin, ZoneRADegMax, MagLim, Cat1, NumCat1)
                End If
            End If
        Next
        '
        NumCat = 0                                                      'Eliminate stars outside search radius
        For j = 0 To Math.Min(NumCat1 - 1, Cat1.Length - 1)
            If NumCat < Cat.Length - 1 Then
                Cat(NumCat) = Cat1(j)
                StarRARad = MathLib.MasToRad(Cat1(j).RAmAS)
                StarDecRad = MathLib.MasToRad(Cat1(j).DecmAS)
                Dist = MathLib.ArcLengthRADec(RARad0, DecRad0, StarRARad, StarDecRad)
                If Dist < RadRad And NumCat < MaxStars Then
                    NumCat = NumCat + 1
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Moves a star from its stored position to Epoch using proper motion in mas per year. RA
    ''' motion is stored times cos(Dec), so it is divided by the cosine of the new Dec. Example:
    ''' DecPM 100 at Epoch 2020 adds 2,000 mas, about 0.56 arcsec.
    ''' </summary>
    Public Shared Sub TycToRad(ByVal Tyc As TychoSAOType, ByVal Epoch As Double, ByRef RARad As Double, ByRef DecRad As Double)
        Dim DeltaT, DeltaTDecmAS, DeltaTAmAS, DecmAS, CosDec, RAmAS As Double
        '
        DeltaT = Epoch - 2000.0                                         'Time from tyc epoch
        DeltaTDecmAS = Tyc.DecPM * DeltaT                               'Change in Dec in mAS
        DecmAS = Tyc.DecmAS + DeltaTDecmAS                              'New Dec in mAS
        DecRad = (Math.PI / 180) * (DecmAS / (3600.0 * 1000.0))         'New Dec in Rad
        If DecRad < -(Math.PI / 2) Then DecRad = -(Math.PI / 2)
        If DecRad > Math.PI / 2 Then DecRad = Math.PI / 2
        '
        CosDec = Math.Cos(DecRad)                                       'Cos(Dec)
        ' Near the poles the cosine is held at 0.00001 or more, which keeps the RA shift finite.
        If CosDec < 0.00001 Then CosDec = 0.00001                       'To prevent crash
        DeltaTAmAS = Tyc.RAPM * DeltaT / CosDec                         'Change in RA in mAS
        RAmAS = Tyc.RAmAS + DeltaTAmAS                                  'New RA in mAS
        RARad = (Math.PI / 180) * (RAmAS / (3600.0 * 1000.0))           'New RA in radians
        ' A single wrap brings RA back into the 0 to 2 PI range.
        If RARad < 0.0 Then RARad = RARad + 2 * Math.PI
        If RARad > 2 * Math.PI Then RARad = RARad - 2 * Math.PI
    End Sub

    ''' <summary>
    ''' Returns the star closest to the given position at Epoch and sets DistAS in arcseconds;
    ''' candidates are chosen from stored positions, then ranked after proper motion. If no star is
    ''' found it returns Nothing, a default record, and DistAS is left unchanged.
    ''' </summary>
    Public Shared Function FindNearestTyc(ByVal RARad0 As Double, ByVal DecRad0 As Double, ByVal RadRad As Double,
                                          ByVal Epoch As Double, ByRef DistAS As Double, Optional ByVal MagLim As Integer = 99999) As TychoSAOType
        Dim MinDist, Dist As Double
        Dim Cat(10000) As TychoSAOType
        Dim NumCat, Index, i As Integer
        Dim StarRA, StarDec As Double
        '
        MakeTycCatalog(RARad0, DecRad0, RadRad, MagLim, Cat, NumCat, 10000)
        If NumCat = 0 Then Return Nothing
        '
        Index = -1
        MinDist = 1.0E+30
        For i = 0 To NumCat - 1
            TycToRad(Cat(i), Epoch, StarRA, StarDec)
            Dist = MathLib.ArcLengthRADec(RARad0, DecRad0, StarRA, StarDec)
            If Dist < MinDist Then
                MinDist = Dist
                Index = i
            End If
        Next
        '
        DistAS = MinDist * (180 / Math.PI) * 3600
        Return Cat(Index)
    End Function

    Public Shared Sub ReadTycMag10()
        ' Loads the file TychoMag10.tyc into TycMag10 and stores its record count in NumTycMag10.
        NumTycMag10 = ReadTycFile("TychoMag10.tyc", TycMag10)
    End Sub
#End Region

    ''' <summary>
    ''' Stores the SeqNum of the first record in every zone file; the lookup below relies on
    ''' sequence numbers running consecutively within each zone.
    ''' </summary>
    Public Shared Sub MakeSeqNumIndex()
        Dim FileName As String
        Dim Tyc1 As TychoSAOType
        For Zone = 0 To 179
            FileName = GetTycFileName(Zone)
            Tyc1 = ReadTycRecord(FileName, 0)
            TycSeqNum(Zone) = Tyc1.SeqNum
        Next
        TycSeqNum(180) = MaxTycSeqNum + 1
    End Sub

    ''' <summary>
    ''' Finds a record by SeqNum with a linear scan for the zone whose start bracket contains it;
    ''' the offset from the zone's first SeqNum is the record number. Example: if zone 5 starts at
    ''' 1000 and zone 6 at 1500, SeqNum 1234 is record 234 of Z005.tyc.
    ''' </summary>
    Public Shared Function ReadTycRecordBySeqNum(SeqNum As Integer) As TychoSAOType
        Dim Done As Boolean
        Dim Zone As Integer
        Dim RecNum As Integer
        Dim FileName As String
        If TycSeqNum(10) = 0 Then MakeSeqNumIndex()
        ' Numbers outside 1 to MaxTycSeqNum return a default record.
        If SeqNum < 1 Or SeqNum > MaxTycSeqNum Then Return Nothing
        '
        Zone = -1                                                   'Find the zone layed out in file
        Do Until Done
            Zone = Zone + 1
            If SeqNum >= TycSeqNum(Zone) And SeqNum < TycSeqNum(Zone + 1) Then Done = True
        Loop
        RecNum = SeqNum - TycSeqNum(Zone)
        FileName = GetTycFileName(Zone)
        Return ReadTycRecord(FileName, RecNum)                          'Get the specific record
    End Function

End Class
