Imports System.Text
Imports SpoolfileReader

Public Class SpoolfileReaderTests

    ' A DEVMODEW block as the reader takes it: 220 bytes, no driver extra.
    Private Shared Function DevModeBytes(Orientation As Short, Copies As Short) As Byte()
        ' The writer's Unicode encoding makes every char written below take two bytes, which
        ' matches the wide-character strings of a DEVMODEW.
        Dim ms As New MemoryStream, w As New BinaryWriter(ms, Encoding.Unicode)
        w.Write("CloudPDF".PadRight(32, ChrW(0)).ToCharArray)
        w.Write(CShort(&H401)) : w.Write(CShort(0)) : w.Write(CShort(220)) : w.Write(CShort(0))
        w.Write(0) 'dmFields
        ' Orientation and Copies go into the slots that the trailing comment names.
        ' ReadsDevModeJobInfoAndPages expects the 2 written by WriteSpoolFile to come back as
        ' LANDSCAPE and the 3 to come back as the copy count.
        For Each v As Short In {Orientation, 9S, 0S, 0S, 100S, Copies, 7S, 600S, 2S, 1S, 600S, 2S, 1S}
            w.Write(v) 'orientation, A4, length, width, scale, copies, source, quality, color, duplex, yres, ttoption, collate
        Next
        w.Write("A4".PadRight(32, ChrW(0)).ToCharArray)
        w.Write(CShort(0))
        For i = 1 To 14 : w.Write(0) : Next
        Return ms.ToArray
    End Function

    ' An A4 EMF at 300 dpi holding one rectangle. Mono's libgdiplus records no EMF, so the records
    ' are written here and read back through System.Drawing's Metafile by the reader.
    Friend Shared Function EmfPage(Width As Integer) As Byte()
        Dim ms As New MemoryStream, w As New BinaryWriter(ms)
        ' Every value is written as an Int32, so the header is 27 × 4 = 108 bytes, the rectangle
        ' is 6 × 4 = 24 and the end record is 5 × 4 = 20. The header's 108 + 24 + 20 = 152 is
        ' therefore the page's whole length, and the test checks it against the bytes read back.
        For Each v In {1, 108, 0, 0, 2479, 3507, 0, 0, 21000, 29700, &H464D4520, &H10000, 108 + 24 + 20, 3, 1, 0, 0, 0, 2480, 3508, 210, 297, 0, 0, 0, 210000, 297000}
            w.Write(v) 'EMR_HEADER; nHandles and sReserved share one Int32
        Next
        ' Width moves only the rectangle's right edge, so pages built with 100 and with 200 differ
        ' in content but have the same length.
        For Each v In {43, 24, 100, 100, 100 + Width, 400} : w.Write(v) : Next 'EMR_RECTANGLE
        For Each v In {14, 20, 0, 16, 20} : w.Write(v) : Next 'EMR_EOF
        Return ms.ToArray
    End Function

    ''' <summary>
    ''' Lays out a spool file as the reader takes it: a length-prefixed DEVMODE (landscape, three
    ''' copies), the length-prefixed UTF-16 job info, one type-12 record per page, and an end record
    ''' of type 0 with length 0.
    ''' </summary>
    Friend Shared Function WriteSpoolFile(JobInfo As String, ParamArray Pages()() As Byte) As String
        Dim FileName = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".SPL")
        Using w As New BinaryWriter(File.Create(FileName))
            Dim dm = DevModeBytes(2, 3)
            w.Write(dm.Length) : w.Write(dm)
            Dim ji = Encoding.Unicode.GetBytes(JobInfo)
            w.Write(ji.Length) : w.Write(ji)
            For Each p In Pages
                w.Write(12) : w.Write(p.Length) : w.Write(p) 'SRT_PAGE
            Next
            ' These two zero Int32s take 8 bytes. When no page comes before them, as in the RAW
            ' case of SkipsJobsItCannotRender, they are all the reader finds after the job info.
            w.Write(0) : w.Write(0) 'SRT_EOF
        End Using
        Return FileName
    End Function

    <Fact>
    Public Sub ReadsDevModeJobInfoAndPages()
        ' The job info is semicolon-separated. Its second and third fields are expected back as
        ' PrintJobUser and PrintJobSystem, and the system name should lose its leading
        ' backslashes.
        Dim FileName = WriteSpoolFile("Report;alice;\\PC1;CloudPDF;cpwPrint;NT EMF 1.008;1;2;1;0;2;1", EmfPage(100), EmfPage(200))
        Dim spl As New EMFSpoolfileReader()
        ' the service reads page by page, as SPL2PDFTXT does
        spl.LoadPages(FileName, EMFSpoolfileReader.OSTypes.Windows7, False)
        Assert.Equal(DevMode.DM_ORIENTATION.LANDSCAPE, spl.DevMode.Orientation)
        Assert.Equal(3S, spl.DevMode.Copies)
        Assert.Equal("A4", spl.DevMode.FormName)
        Assert.Equal(4961, spl.DevMode.PaperWidthPixels)
        Assert.Equal("alice", spl.PrintJobUser)
        Assert.Equal("PC1", spl.PrintJobSystem)
        Assert.True(spl.PrintJobAttributesValid)
        Assert.Equal(2, spl.PrintJobPagesPerSide)
        Assert.Equal(EMFSpoolfileReader.PageOrderFlags.REVERSE_PRINT, spl.PrintJobPageOrder)
        Assert.Equal(EMFSpoolfileReader.NupDirection.DOWN_THEN_RIGHT, spl.PrintJobNupDirection)
        ' GetNextPage fills page and returns False once the pages run out; two pages were written,
        ' so Count should end at 2.
        Dim page As Object = Nothing, Count = 0
        While spl.GetNextPage(page)
            Count += 1
            Dim p As EMFPage = page
            Assert.Equal(p.EMFBytes.Length, p.Header.FileSize)
            ' The three records are the header, the rectangle and the end record that EmfPage
            ' wrote.
            Assert.Equal(3, p.Header.RecordCount)
            Assert.Equal(300, p.Header.DPIX)
            Assert.Equal(2480, p.Header.WidthPx)
            Using img = p.GetImage()
                Assert.True(img.Width > 0)
            End Using
        End While
        Assert.Equal(2, Count)
    End Sub

    <Fact>
    Public Sub SkipsJobsItCannotRender()
        ' another print processor, and a RAW job whose data is the rest of the file
        Dim FileName = WriteSpoolFile("Report;alice;PC1;OtherDriver;winprint;NT EMF 1.008;1;1;0;0;1;0", EmfPage(100))
        ' When the job info names a print processor other than cpwPrint, LoadPages is expected to
        ' return 0.
        Assert.Equal(0, New EMFSpoolfileReader().LoadPages(FileName, EMFSpoolfileReader.OSTypes.Windows7))
        FileName = WriteSpoolFile("Report;alice;PC1;OtherDriver;cpwPrint;RAW;1;1;0;0;1;0")
        Dim spl As New EMFSpoolfileReader()
        ' For a RAW job the result is the number of bytes kept in RawData, not a page count. With
        ' no pages written, that is the 8-byte end record.
        Assert.Equal(8, spl.LoadPages(FileName, EMFSpoolfileReader.OSTypes.Windows7))
        Assert.Equal(8, spl.RawData.Length)
    End Sub

    <Fact>
    Public Sub RejectsInvalidLengths()
        Dim FileName = Path.Combine(Path.GetTempPath, Guid.NewGuid.ToString & ".SPL")
        ' A DEVMODE length of 5000 with nothing after it runs past the end of the file.
        File.WriteAllBytes(FileName, BitConverter.GetBytes(5000))
        Assert.Throws(Of InvalidDataException)(Function() New EMFSpoolfileReader().LoadPages(FileName, EMFSpoolfileReader.OSTypes.Windows7))
        ' A new name is needed because the first file is still on disk.
        FileName &= "2.SPL"
        Using w As New BinaryWriter(File.Create(FileName))
            Dim dm = DevModeBytes(1, 1)
            ' After a valid DEVMODE, a job info length of -1 must also be rejected.
            w.Write(dm.Length) : w.Write(dm) : w.Write(-1)
        End Using
        Assert.Throws(Of InvalidDataException)(Function() New EMFSpoolfileReader().LoadPages(FileName, EMFSpoolfileReader.OSTypes.Windows7))
    End Sub

End Class
