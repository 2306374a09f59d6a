' Stand-in for WPF's System.Printing.PrintTicket (ReachFramework.dll) and the value types and
' enumerations its properties take, which Mono lacks. The ticket only holds the values set on it;
' the enumeration values are those of the Windows originals.
Namespace System.Printing

    ''' <summary>
    ''' The print settings of a job. Every setting is Nothing until it is set.
    ''' </summary>
    Public NotInheritable Class PrintTicket

        Public Property Collation As Nullable(Of Collation)
        Public Property CopyCount As Nullable(Of Integer)
        Public Property DeviceFontSubstitution As Nullable(Of DeviceFontSubstitution)
        Public Property Duplexing As Nullable(Of Duplexing)
        Public Property InputBin As Nullable(Of InputBin)
        Public Property OutputColor As Nullable(Of OutputColor)
        Public Property OutputQuality As Nullable(Of OutputQuality)
        Public Property PageBorderless As Nullable(Of PageBorderless)
        Public Property PageMediaSize As PageMediaSize
        Public Property PageMediaType As Nullable(Of PageMediaType)
        Public Property PageOrder As Nullable(Of PageOrder)
        Public Property PageOrientation As Nullable(Of PageOrientation)
        Public Property PageResolution As PageResolution
        Public Property PageScalingFactor As Nullable(Of Integer)
        Public Property PagesPerSheet As Nullable(Of Integer)
        Public Property PagesPerSheetDirection As Nullable(Of PagesPerSheetDirection)
        Public Property TrueTypeFontMode As Nullable(Of TrueTypeFontMode)

    End Class

    ''' <summary>
    ''' A page size, either by name or by width and height in 1/96 inch.
    ''' </summary>
    Public NotInheritable Class PageMediaSize

        Public ReadOnly Property PageMediaSizeName As Nullable(Of PageMediaSizeName)
        Public ReadOnly Property Width As Nullable(Of Double)
        Public ReadOnly Property Height As Nullable(Of Double)

        Public Sub New(ByVal width As Double, ByVal height As Double)
            Me.Width = width
            Me.Height = height
        End Sub

        Public Sub New(ByVal mediaSizeName As PageMediaSizeName)
            PageMediaSizeName = mediaSizeName
        End Sub

        Public Overrides Function ToString() As String
            Return If(PageMediaSizeName.HasValue, PageMediaSizeName.ToString, "") & " (" & Width.ToString & " x " & Height.ToString & ")"
        End Function

    End Class

    ''' <summary>
    ''' A page resolution in dots per inch.
    ''' </summary>
    Public NotInheritable Class PageResolution

        Public ReadOnly Property X As Nullable(Of Integer)
        Public ReadOnly Property Y As Nullable(Of Integer)

        Public Sub New(ByVal resolutionX As Integer, ByVal resolutionY As Integer)
            X = resolutionX
            Y = resolutionY
        End Sub

        Public Overrides Function ToString() As String
            Return X.ToString & " x " & Y.ToString
        End Function

    End Class

    ''' <summary>
    ''' Named page sizes. Callers cast a paper size number to it, so only Unknown is named here.
    ''' </summary>
    Public Enum PageMediaSizeName
        Unknown = 0
    End Enum

    Public Enum PageMediaType
        Unknown = 0
    End Enum

    Public Enum PageOrientation
        Unknown = 0
        Landscape = 1
        Portrait = 2
    End Enum

    Public Enum Duplexing
        Unknown = 0
        OneSided = 1
        TwoSidedShortEdge = 2
        TwoSidedLongEdge = 3
    End Enum

    Public Enum Collation
        Unknown = 0
        Collated = 1
        Uncollated = 2
    End Enum

    Public Enum OutputColor
        Unknown = 0
        Color = 1
        Grayscale = 2
        Monochrome = 3
    End Enum

    Public Enum PageOrder
        Unknown = 0
        Standard = 1
        Reverse = 2
    End Enum

    Public Enum TrueTypeFontMode
        Unknown = 0
        Automatic = 1
        DownloadAsOutlineFont = 2
        DownloadAsRasterFont = 3
        DownloadAsNativeTrueTypeFont = 4
        RenderAsBitmap = 5
    End Enum

    Public Enum DeviceFontSubstitution
        Unknown = 0
        Off = 1
        [On] = 2
    End Enum

    Public Enum PageBorderless
        Unknown = 0
        Borderless = 1
    End Enum

    Public Enum PagesPerSheetDirection
        Unknown = 0
        RightBottom = 1
        BottomRight = 2
        LeftBottom = 3
        BottomLeft = 4
    End Enum

    Public Enum OutputQuality
        Unknown = 0
        Draft = 2
        High = 4
        Normal = 5
    End Enum

    Public Enum InputBin
        Unknown = 0
        AutoSelect = 1
        Cassette = 2
        Tractor = 3
        AutoSheetFeeder = 4
        Manual = 5
    End Enum

End Namespace
