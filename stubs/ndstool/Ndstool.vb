''' <summary>
''' Stand-in for ndstool.exe, the Nintendo DS image tool that the patcher shells out to. It does
''' only the calls Form1 makes: -x IMAGE with -h alone (the header) or with every part, and
''' -c IMAGE to rebuild an image from those parts. The layout follows the public format
''' documentation (GBATEK).
''' </summary>
Module Ndstool
    'The header is 0x200 bytes, in an area of 0x4000 before the first part
    Const HeaderSize As Integer = &H200
    Const HeaderArea As Integer = &H4000
    Const Alignment As Integer = &H200
    'Offsets of the two overlay tables' offset and size fields
    ReadOnly OverlayTables As Integer() = {&H50, &H58}

    Function Main(ByVal args As String()) As Integer
        Try
            Dim Options As New Dictionary(Of String, String)
            For i As Integer = 2 To args.Length - 2 Step 2
                Options(args(i)) = args(i + 1)
            Next
            If args(0) = "-x" Then
                Extract(File.ReadAllBytes(args(1)), Options)
            ElseIf args(0) = "-c" Then
                File.WriteAllBytes(args(1), Create(Options))
            Else
                Throw New ArgumentException("unknown action " & args(0))
            End If
            Return 0
        Catch ex As Exception
            Console.Error.WriteLine("ndstool (stand-in): " & ex.Message)
            Return 1
        End Try
    End Function

    Sub Extract(ByVal Rom As Byte(), ByVal Options As Dictionary(Of String, String))
        If Options.ContainsKey("-h") Then File.WriteAllBytes(Options("-h"), Slice(Rom, 0, Math.Min(HeaderSize, Rom.Length)))
        If Options.ContainsKey("-9") Then File.WriteAllBytes(Options("-9"), Slice(Rom, Word(Rom, &H20), Word(Rom, &H2C)))
        If Options.ContainsKey("-7") Then File.WriteAllBytes(Options("-7"), Slice(Rom, Word(Rom, &H30), Word(Rom, &H3C)))
        If Options.ContainsKey("-y9") Then File.WriteAllBytes(Options("-y9"), Slice(Rom, Word(Rom, &H50), Word(Rom, &H54)))
        If Options.ContainsKey("-y7") Then File.WriteAllBytes(Options("-y7"), Slice(Rom, Word(Rom, &H58), Word(Rom, &H5C)))
        If Options.ContainsKey("-t") Then File.WriteAllBytes(Options("-t"), Slice(Rom, Word(Rom, &H68), BannerSize(BitConverter.ToUInt16(Rom, Word(Rom, &H68)))))
        If Options.ContainsKey("-y") Then
            Directory.CreateDirectory(Options("-y"))
            ' Each overlay entry is 32 bytes with its file id at +0x18.
            For Each Table As Integer In OverlayTables
                For Entry As Integer = Word(Rom, Table) To Word(Rom, Table) + Word(Rom, Table + 4) - 32 Step 32
                    ExtractFile(Rom, Word(Rom, Entry + &H18), Path.Combine(Options("-y"), OverlayName(Word(Rom, Entry + &H18))))
                Next
            Next
        End If
        If Options.ContainsKey("-d") Then ExtractFolder(Rom, 0, Options("-d"))
    End Sub

    ''' <summary>
    ''' Writes directory Id of the name table (0 is the root) and all below it into Folder. Each
    ''' main table entry holds its names' offset and first file id; each name is a length byte,
    ''' bit 7 set for a subdirectory whose 0xF0xx id follows the name, and 0 ends the list.
    ''' </summary>
    Sub ExtractFolder(ByVal Rom As Byte(), ByVal Id As Integer, ByVal Folder As String)
        Directory.CreateDirectory(Folder)
        Dim Fnt As Integer = Word(Rom, &H40)
        Dim Entry As Integer = Fnt + Word(Rom, Fnt + Id * 8)
        Dim FileId As Integer = BitConverter.ToUInt16(Rom, Fnt + Id * 8 + 4)
        Do While Rom(Entry) <> 0
            Dim Length As Integer = Rom(Entry) And &H7F
            Dim Target As String = Path.Combine(Folder, Text.Encoding.UTF8.GetString(Rom, Entry + 1, Length))
            If (Rom(Entry) And &H80) <> 0 Then
                ExtractFolder(Rom, BitConverter.ToUInt16(Rom, Entry + 1 + Length) And &HFFF, Target)
                Entry += Length + 3
            Else
                ExtractFile(Rom, FileId, Target)
                FileId += 1
                Entry += Length + 1
            End If
        Loop
    End Sub

    'The allocation table holds a start and an end offset, 8 bytes a file
    Sub ExtractFile(ByVal Rom As Byte(), ByVal FileId As Integer, ByVal Target As String)
        Dim Fat As Integer = Word(Rom, &H48) + FileId * 8
        File.WriteAllBytes(Target, Slice(Rom, Word(Rom, Fat), Word(Rom, Fat + 4) - Word(Rom, Fat)))
    End Sub

    ''' <summary>
    ''' Lays the parts out aligned after the header area and fills their offsets and sizes, the
    ''' used size and the CRC into the given header; its title and game code stay. Overlays get
    ''' the first file ids, then the data files.
    ''' </summary>
    Function Create(ByVal Options As Dictionary(Of String, String)) As Byte()
        Dim Header As Byte() = File.ReadAllBytes(Options("-h"))
        If Header.Length < HeaderSize Then Array.Resize(Header, HeaderSize)
        Dim Rom As New MemoryStream()
        Rom.Write(Header, 0, Header.Length)
        Rom.SetLength(HeaderArea)
        Dim Files As New List(Of String)
        Dim Tables As New List(Of Byte())
        For Each Name As String In {"-y9", "-y7"}
            Dim Table As Byte() = File.ReadAllBytes(Options(Name))
            For Entry As Integer = 0 To Table.Length - 32 Step 32
                Files.Add(Path.Combine(Options("-y"), OverlayName(BitConverter.ToInt32(Table, Entry + &H18))))
                BitConverter.GetBytes(Files.Count - 1).CopyTo(Table, Entry + &H18)
            Next
            Tables.Add(Table)
        Next
        Dim Fnt As Byte() = NameTable(Options("-d"), Files)
        Place(Rom, Header, &H20, &H2C, File.ReadAllBytes(Options("-9")))
        Place(Rom, Header, &H30, &H3C, File.ReadAllBytes(Options("-7")))
        Place(Rom, Header, &H50, &H54, Tables(0))
        Place(Rom, Header, &H58, &H5C, Tables(1))
        Place(Rom, Header, &H40, &H44, Fnt)
        Dim Fat(Files.Count * 8 - 1) As Byte
        Dim FatOffset As Integer = Place(Rom, Header, &H48, &H4C, Fat)
        BitConverter.GetBytes(Append(Rom, File.ReadAllBytes(Options("-t")))).CopyTo(Header, &H68)
        For FileId As Integer = 0 To Files.Count - 1
            Dim Data As Byte() = File.ReadAllBytes(Files(FileId))
            Dim Start As Integer = Append(Rom, Data)
            BitConverter.GetBytes(Start).CopyTo(Fat, FileId * 8)
            BitConverter.GetBytes(Start + Data.Length).CopyTo(Fat, FileId * 8 + 4)
        Next
        Rom.Position = FatOffset
        Rom.Write(Fat, 0, Fat.Length)
        BitConverter.GetBytes(CInt(Rom.Length)).CopyTo(Header, &H80)
        BitConverter.GetBytes(HeaderArea).CopyTo(Header, &H84)
        BitConverter.GetBytes(Crc16(Header, &H15E)).CopyTo(Header, &H15E)
        Rom.Position = 0
        Rom.Write(Header, 0, Header.Length)
        Return Rom.ToArray()
    End Function

    ''' <summary>
    ''' Builds the name table of Root, adding its files to Files in file id order. Directories are
    ''' numbered breadth first from 0xF000; the root's parent field holds the directory count.
    ''' </summary>
    Function NameTable(ByVal Root As String, ByVal Files As List(Of String)) As Byte()
        Dim Folders As New List(Of String) From {Root}
        Dim Parents As New List(Of Integer) From {0}
        Dim FirstIds As New List(Of Integer)
        Dim Names As New List(Of Byte())
        Dim Id As Integer = 0
        Do While Id < Folders.Count
            Dim Table As New MemoryStream()
            FirstIds.Add(Files.Count)
            Dim Entries As String() = Directory.GetFileSystemEntries(Folders(Id))
            Array.Sort(Entries, StringComparer.Ordinal)
            For Each Entry As String In Entries
                Dim Name As Byte() = Text.Encoding.UTF8.GetBytes(Path.GetFileName(Entry))
                If Directory.Exists(Entry) Then
                    Table.WriteByte(CByte(&H80 Or Name.Length))
                    Table.Write(Name, 0, Name.Length)
                    Table.Write(BitConverter.GetBytes(CUShort(&HF000 + Folders.Count)), 0, 2)
                    Folders.Add(Entry)
                    Parents.Add(&HF000 + Id)
                Else
                    Table.WriteByte(CByte(Name.Length))
                    Table.Write(Name, 0, Name.Length)
                    Files.Add(Entry)
                End If
            Next
            Table.WriteByte(0)
            Names.Add(Table.ToArray())
            Id += 1
        Loop
        Parents(0) = Folders.Count
        Dim Fnt As New MemoryStream()
        Dim Offset As Integer = Folders.Count * 8
        For Id = 0 To Folders.Count - 1
            Fnt.Write(BitConverter.GetBytes(Offset), 0, 4)
            Fnt.Write(BitConverter.GetBytes(CUShort(FirstIds(Id))), 0, 2)
            Fnt.Write(BitConverter.GetBytes(CUShort(Parents(Id))), 0, 2)
            Offset += Names(Id).Length
        Next
        For Each Table As Byte() In Names
            Fnt.Write(Table, 0, Table.Length)
        Next
        Return Fnt.ToArray()
    End Function

    'Appends Data and fills its offset and size into the header fields given
    Function Place(ByVal Rom As MemoryStream, ByVal Header As Byte(), ByVal OffsetField As Integer, ByVal SizeField As Integer, ByVal Data As Byte()) As Integer
        Dim Start As Integer = Append(Rom, Data)
        BitConverter.GetBytes(Start).CopyTo(Header, OffsetField)
        BitConverter.GetBytes(Data.Length).CopyTo(Header, SizeField)
        Return Start
    End Function

    Function Append(ByVal Rom As MemoryStream, ByVal Data As Byte()) As Integer
        Rom.SetLength(((Rom.Length + Alignment - 1) \ Alignment) * Alignment)
        Dim Start As Integer = CInt(Rom.Length)
        Rom.Position = Start
        Rom.Write(Data, 0, Data.Length)
        Return Start
    End Function

    'CRC-16 with polynomial 0xA001 (reflected) and start value 0xFFFF
    Function Crc16(ByVal Data As Byte(), ByVal Length As Integer) As UShort
        Dim Crc As Integer = &HFFFF
        For i As Integer = 0 To Length - 1
            Crc = Crc Xor Data(i)
            For Bit As Integer = 1 To 8
                If (Crc And 1) <> 0 Then Crc = (Crc >> 1) Xor &HA001 Else Crc >>= 1
            Next
        Next
        Return CUShort(Crc)
    End Function

    'The banner's size follows its version
    Function BannerSize(ByVal Version As Integer) As Integer
        Select Case Version
            Case 2 : Return &H940
            Case 3 : Return &HA40
            Case &H103 : Return &H23C0
            Case Else : Return &H840
        End Select
    End Function

    Function OverlayName(ByVal FileId As Integer) As String
        Return "overlay_" & FileId.ToString("D4") & ".bin"
    End Function

    Function Word(ByVal Rom As Byte(), ByVal At As Integer) As Integer
        Return BitConverter.ToInt32(Rom, At)
    End Function

    Function Slice(ByVal Rom As Byte(), ByVal Start As Integer, ByVal Length As Integer) As Byte()
        Dim Part(Length - 1) As Byte
        Array.Copy(Rom, Start, Part, 0, Length)
        Return Part
    End Function
End Module
