' Gathers one print job's ticket options, each kept in its own ticket item object that stays
' Nothing until something creates it. Setters build the item on first use and afterwards overwrite
' its fields in place. Most getters return a fixed default when the item is absent, without
' creating it, but GetMargins, GetMediaSize, GetColor and GetVendorTicketItems create and store
' one. ToString joins only the items that exist, so an item shows up in the text once a setter or
' one of those getters has made it. Option Compare Text makes the string matches in GetDuplex and
' GetOrientation ignore case.
Option Compare Text


Namespace GoogleCloudPrint.DeviceDescription
Public Class PrinterTicketSection
    ' A list of vendor ticket items associated with this print job.
    Public vendor_ticket_item As List(Of VendorTicketItem)

    ''' <summary>
    ''' Each of these fields is Nothing until set, and ToString leaves out every field that is
    ''' Nothing.
    ''' </summary>
    Public color As ColorTicketItem
    Public duplex As DuplexTicketItem
    Public page_orientation As PageOrientationTicketItem
    Public copies As CopiesTicketItem
    Public dpi As DpiTicketItem
    Public media_size As MediaSizeTicketItem
    Public collate As CollateTicketItem
    Public reverse_order As ReverseOrderTicketItem
    Public page_range As PageRangeTicketItem
    Public margins As MarginsTicketItem

    ''' <summary>
    ''' Only the first call allocates the item; later calls change its count in place, so references
    ''' obtained earlier see the new value.
    ''' </summary>
    Public Sub SetCopies(ByVal Copies As Integer)
        If Me.copies Is Nothing Then
            Me.copies = New CopiesTicketItem(Copies)
        Else
            Me.copies.copies = Copies
        End If
    End Sub

    ''' <summary>
    ''' Returns 1 when no copies item exists, the same as CopiesTicketItem's own field default, and
    ''' leaves the field Nothing.
    ''' </summary>
    Public Function GetCopies() As Integer
        If copies Is Nothing Then
            Return 1
        Else
            Return copies.copies
        End If
    End Function
    Public Sub SetDpi(ByVal HorizontalDpi As Integer, ByVal VerticalDpi As Integer)
        If dpi Is Nothing Then
            dpi = New DpiTicketItem(HorizontalDpi, VerticalDpi)
        Else
            dpi.horizontal_dpi = HorizontalDpi
            dpi.vertical_dpi = VerticalDpi
        End If
    End Sub

    ''' <summary>
    ''' Returns 300 without creating a dpi item when none exists. After SetDpi(600, 300) this
    ''' returns 300 and GetDpiHorizontal returns 600.
    ''' </summary>
    Public Function GetDpiVertical() As Integer
        If dpi Is Nothing Then
            Return 300
        Else
            Return dpi.vertical_dpi
        End If
    End Function
    Public Function GetDpiHorizontal() As Integer
        If dpi Is Nothing Then
            Return 300
        Else
            Return dpi.horizontal_dpi
        End If
    End Function
    ''' <summary>
    ''' Arguments run top, left, bottom, right, the same order as the MarginsTicketItem constructor,
    ''' not clockwise.
    ''' </summary>
    Public Sub SetMargins(ByVal top As Integer, ByVal left As Integer, ByVal Bottom As Integer, ByVal Right As Integer)
        If margins Is Nothing Then
            margins = New MarginsTicketItem(top, left, Bottom, Right)
        Else
            margins.top_microns = top
            margins.left_microns = left
            margins.bottom_microns = Bottom
            margins.right_microns = Right
        End If
    End Sub

    ''' <summary>
    ''' Unlike the copies and dpi getters, this stores a zero-margin item when none exists, so
    ''' calling it makes margins appear in ToString output.
    ''' </summary>
    Public Function GetMargins() As MarginsTicketItem
        If margins Is Nothing Then
            margins = New MarginsTicketItem(0, 0, 0, 0)
        End If
        Return margins
    End Function
    ''' <summary>
    ''' VendorId defaults to an empty string, and calling without it overwrites any id stored
    ''' earlier.
    ''' </summary>
    Public Sub SetMediaSize(ByVal WidthMicrons As Integer, ByVal HeightMicrons As Integer, Optional ByVal VendorId As String = "")
        If media_size Is Nothing Then
            media_size = New MediaSizeTicketItem(WidthMicrons, HeightMicrons, VendorId)
        Else
            media_size.width_microns = WidthMicrons
            media_size.height_microns = HeightMicrons
            media_size.vendor_id = VendorId
        End If
    End Sub

    ''' <summary>
    ''' Stores a default media size item when absent, so a caller can edit the returned object's
    ''' fields and the edits stay with this ticket.
    ''' </summary>
    Public Function GetMediaSize() As MediaSizeTicketItem
        If media_size Is Nothing Then
            media_size = New MediaSizeTicketItem
        End If
        Return media_size
    End Function

    Public Sub SetCollate(ByVal Collate As Boolean)
        If Me.collate Is Nothing Then
            Me.collate = New CollateTicketItem(Collate)
        Else
            Me.collate.collate = Collate
        End If
    End Sub

    ''' <summary>
    ''' A missing collate item reads as False; the reverse order getter below follows the same rule.
    ''' </summary>
    Public Function GetCollation() As Boolean
        If collate Is Nothing Then
            Return False
        Else
            Return collate.collate
        End If
    End Function

    Public Sub SetReverse(ByVal Reverse As Boolean)
        If reverse_order Is Nothing Then
            reverse_order = New ReverseOrderTicketItem(Reverse)
        Else
            reverse_order.reverse_order = Reverse
        End If
    End Sub

    Public Function GetReverse() As Boolean
        If reverse_order Is Nothing Then
            Return False
        Else
            Return reverse_order.reverse_order
        End If
    End Function

    Public Sub SetDuplex(ByVal Type As DuplexOption.DuplexType)
        If duplex Is Nothing Then
            duplex = New DuplexTicketItem(Type)
        Else
            duplex.type = Type.ToString()
        End If
    End Sub

    ''' <summary>
    ''' The stored type is a string compared against each enum name. Under Option Compare Text a
    ''' value such as long_edge also matches LONG_EDGE.
    ''' </summary>
    Public Function GetDuplex() As DuplexOption.DuplexType
        If duplex Is Nothing Then
            Return DuplexOption.DuplexType.NO_DUPLEX
        Else
            Select Case duplex.type
                Case DuplexOption.DuplexType.NO_DUPLEX.ToString()
                    Return DuplexOption.DuplexType.NO_DUPLEX
                Case DuplexOption.DuplexType.SHORT_EDGE.ToString()
                    Return DuplexOption.DuplexType.SHORT_EDGE
                Case DuplexOption.DuplexType.LONG_EDGE.ToString()
                    Return DuplexOption.DuplexType.LONG_EDGE
            End Select
        End If
    End Function

    Public Sub SetOrientation(ByVal Type As OrientationOption.OrientationType)
        If page_orientation Is Nothing Then
            page_orientation = New PageOrientationTicketItem(Type)
        Else
            page_orientation.type = Type.ToString()
        End If
    End Sub

    ''' <summary>
    ''' The string comparison follows the same case-insensitive matching as GetDuplex, and a missing
    ''' item reads as PORTRAIT.
    ''' </summary>
    Public Function GetOrientation() As OrientationOption.OrientationType
        If page_orientation Is Nothing Then
            Return OrientationOption.OrientationType.PORTRAIT
        Else
            Select Case page_orientation.type
                Case OrientationOption.OrientationType.PORTRAIT.ToString()
                    Return OrientationOption.OrientationType.PORTRAIT
                Case OrientationOption.OrientationType.LANDSCAPE.ToString()
                    Return OrientationOption.OrientationType.LANDSCAPE
            End Select
        End If
    End Function

    Public Sub SetColor(ByVal Type As ColorOption.ColorType, ByVal Id As String)
        If color Is Nothing Then
            color = New ColorTicketItem(Type, Id)
        Else
            color.type = Type.ToString()
            color.vendor_id = Id
        End If
    End Sub

    ''' <summary>
    ''' The default created here is STANDARD_COLOR with an empty id. A ColorTicketItem built with
    ''' its parameterless constructor starts as STANDARD_MONOCHROME instead.
    ''' </summary>
    Public Function GetColor() As ColorTicketItem
        If color Is Nothing Then
            color = New ColorTicketItem(ColorOption.ColorType.STANDARD_COLOR, "")
        End If
        Return color
    End Function
    ''' <summary>
    ''' Ranges accumulate: each call appends another interval, and nothing here removes earlier
    ''' ones.
    ''' </summary>
    Public Sub AddPageRange(ByVal Start As Integer, ByVal [End] As Integer)
        If page_range Is Nothing Then
            page_range = New PageRangeTicketItem
        End If
        page_range.AddRange(Start, [End])
    End Sub

    ''' <summary>
    ''' When ranges exist, this returns the live list, so edits to it change the ticket. With no
    ''' ranges it returns a fresh empty list that is not attached to the ticket.
    ''' </summary>
    Public Function GetPageRanges() As List(Of PageRangeInterval)
        If page_range Is Nothing Then
            Return New List(Of PageRangeInterval)
        Else
            Return page_range.interval
        End If
    End Function

    Public Sub AddVendorTicketItem(ByVal Id As String, ByVal Value As String)
        If vendor_ticket_item Is Nothing Then
            vendor_ticket_item = New List(Of VendorTicketItem)
        End If
        vendor_ticket_item.Add(New VendorTicketItem(Id, Value))
    End Sub

    ''' <summary>
    ''' Creates and stores an empty list on the first call, so callers can add items to the returned
    ''' list directly.
    ''' </summary>
    Public Function GetVendorTicketItems() As List(Of VendorTicketItem)
        If vendor_ticket_item Is Nothing Then
            vendor_ticket_item = New List(Of VendorTicketItem)
        End If
        Return vendor_ticket_item
    End Function


    ''' <summary>
    ''' Returns an empty string when no item has been created.
    ''' </summary>
    Public Overrides Function ToString() As String

        Dim Result As String = ""

        If Not copies Is Nothing Then
            Result += copies.ToString()
        End If

        If Not collate Is Nothing Then
            Result += collate.ToString()
        End If

        If Not dpi Is Nothing Then
            Result += dpi.ToString()
        End If

        If Not color Is Nothing Then
            Result += color.ToString()
        End If

        If Not reverse_order Is Nothing Then
            Result += reverse_order.ToString()
        End If

        If Not page_orientation Is Nothing Then
            Result += page_orientation.ToString()
        End If

        If Not duplex Is Nothing Then
            Result += duplex.ToString()
        End If

        If Not media_size Is Nothing Then
            Result += media_size.ToString()
        End If

        If Not page_range Is Nothing Then
            ' The item's own text already ends in a newline, so this section and the ones after it
            ' are each followed by a blank line.
            Result += page_range.ToString() + vbNewLine
        End If

        If Not margins Is Nothing Then
            Result += margins.ToString() + vbNewLine
        End If

        If Not vendor_ticket_item Is Nothing Then
            For Each VendorTicketItem As VendorTicketItem In vendor_ticket_item
                Result += VendorTicketItem.ToString() + vbNewLine
            Next
        End If

        Return Result
    End Function
End Class
End Namespace
