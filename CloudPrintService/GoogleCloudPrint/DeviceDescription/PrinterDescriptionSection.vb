' Collects a printer's whole description, in which each part is a field that stays Nothing until
' it is assigned or an Add or Set method creates it on first use. FixCapabilitiesDefaults makes
' sure the vendor select, dpi, color, media and duplex lists each end up with a default.
' DeleteSingletonCapabilities drops vendor choices that offer nothing to choose. ToString renders
' only the parts that exist, under fixed labels. FixCapabilitiesDefaults can set dpi back to
' Nothing, so the dpi section may vanish after it runs.
Option Compare Text
Option Strict Off

Namespace GoogleCloudPrint.DeviceDescription
Public Class PrinterDescriptionSection
    Public supported_content_type As List(Of SupportedContentType)
    Public input_tray_unit As List(Of InputTray)
    Public output_bin_unit As List(Of OutputTray)
    Public page_orientation As PageOrientation
    Public color As Color
    Public dpi As Dpi
    Public margins As Margins
    Public copies As Copies
    Public duplex As Duplex
    Public vendor_capability As List(Of VendorCapability)
    Public collate As Collate
    Public reverse_order As ReverseOrder
    Public media_size As MediaSize
    Public page_range As PageRange

    ''' <summary>
    ''' Sections appear in a fixed order and are skipped when Nothing, so an empty description
    ''' yields just a line break; list sections print one labelled line per entry.
    ''' </summary>
    Public Overrides Function ToString() As String
        Dim ret As String = vbCrLf
        If Not copies Is Nothing Then ret &= "       copies:" & copies.ToString() & vbCrLf
        If Not collate Is Nothing Then ret &= "      collate:" & collate.ToString() & vbCrLf
        If Not reverse_order Is Nothing Then ret &= "      reverse:" & reverse_order.ToString() & vbCrLf
        If Not supported_content_type Is Nothing Then
            For Each sct As SupportedContentType In supported_content_type
                ret &= "     conttype:" & sct.ToString() & vbCrLf
            Next
        End If
        If Not input_tray_unit Is Nothing Then
            For Each itr As InputTray In input_tray_unit
                ret &= "    inputtray:" & itr.ToString() & vbCrLf
            Next
        End If
        If Not output_bin_unit Is Nothing Then
            For Each otr As OutputTray In output_bin_unit
                ret &= "   outputtray:" & otr.ToString() & vbCrLf
            Next
        End If
        If Not page_orientation Is Nothing Then ret &= "  orientation>" & page_orientation.ToString() & vbCrLf
        If Not color Is Nothing Then ret &= "        color>" & color.ToString() & vbCrLf
        If Not dpi Is Nothing Then ret &= "          dpi>" & dpi.ToString() & vbCrLf
        If Not margins Is Nothing Then ret &= "      margins>" & margins.ToString() & vbCrLf
        If Not duplex Is Nothing Then ret &= "       duplex>" & duplex.ToString() & vbCrLf
        If Not media_size Is Nothing Then ret &= "        media>" & media_size.ToString() & vbCrLf
        If Not page_range Is Nothing Then ret &= "    pagerange>" & page_range.ToString() & vbCrLf
        If Not vendor_capability Is Nothing Then
            For Each vc As VendorCapability In vendor_capability
                ret &= "    vendorcap:" & vc.ToString() & vbCrLf
            Next
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Each Add method follows the same pattern: it creates the container on the first call and
    ''' then appends, so duplicates are kept unless the container filters them, as Duplex and
    ''' AddColor do.
    ''' </summary>
    Public Sub AddContentType(ByVal ContentType As String)
        If supported_content_type Is Nothing Then
            supported_content_type = New List(Of DeviceDescription.SupportedContentType)
        End If
        supported_content_type.Add(New SupportedContentType(ContentType))
    End Sub
    Public Sub AddInputTray(ByVal TrayType As InputTray.TrayType, Optional ByVal Id As String = "", Optional ByVal Index As Integer = 0, Optional ByVal customDisplayName As String = "")
        If input_tray_unit Is Nothing Then
            input_tray_unit = New List(Of DeviceDescription.InputTray)
        End If
        input_tray_unit.Add(New InputTray(TrayType, Id, Index, customDisplayName))
    End Sub
    Public Sub AddOutputBin(ByVal BinType As OutputTray.TrayType, Optional ByVal Id As String = "", Optional ByVal Index As Integer = 0, Optional ByVal customDisplayName As String = "")
        If output_bin_unit Is Nothing Then
            output_bin_unit = New List(Of DeviceDescription.OutputTray)
        End If
        output_bin_unit.Add(New OutputTray(BinType, Id, Index, customDisplayName))
    End Sub
    Public Sub AddOrientation(ByVal OrientationType As OrientationOption.OrientationType, Optional ByVal [Default] As Boolean = False)
        If page_orientation Is Nothing Then
            page_orientation = New PageOrientation()
        End If
        page_orientation.option.Add(New OrientationOption(OrientationType, [Default]))
    End Sub
    ''' <summary>
    ''' An end of 0 leaves the interval open-ended, as PageRangeInterval handles it.
    ''' </summary>
    Public Sub AddPageRange(ByVal Start As Integer, Optional ByVal [end] As Integer = 0)
        If page_range Is Nothing Then
            page_range = New PageRange()
        End If
        page_range.default.Add(New PageRangeInterval(Start, [end]))
    End Sub
    Public Sub AddDuplex(ByVal DuplexType As DuplexOption.DuplexType, Optional ByVal [Default] As Boolean = False)
        If duplex Is Nothing Then duplex = New Duplex
        duplex.AddOption(New DuplexOption(DuplexType, [Default]))
    End Sub
    ''' <summary>
    ''' A Boolean default of Nothing is False, so an option is not default unless the caller asks
    ''' for it.
    ''' </summary>
    Public Sub AddMargins(ByVal MarginType As MarginsOption.MarginsType, ByVal Top As Integer, ByVal Left As Integer, ByVal Bottom As Integer, ByVal Right As Integer, Optional ByVal [Default] As Boolean = Nothing)
        If margins Is Nothing Then
            margins = New Margins()
        End If
        margins.option.Add(New MarginsOption(MarginType, Top, Left, Bottom, Right, [Default]))
    End Sub
    Public Sub AddDpi(ByVal HorizontalDpi As Integer, ByVal VerticalDpi As Integer, Optional ByVal [Default] As Boolean = Nothing)
        If dpi Is Nothing Then dpi = New Dpi
        dpi.option.Add(New DpiOption(HorizontalDpi, VerticalDpi, [Default]))
    End Sub
    ''' <summary>
    ''' Standard color and standard monochrome are each added at most once, and a repeat of either
    ''' returns without change; other color types are appended every time.
    ''' </summary>
    Public Sub AddColor(ByVal ColorType As ColorOption.ColorType, Optional ByVal Id As String = "", Optional ByVal CustomDisplayName As String = "", Optional ByVal [Default] As Boolean = Nothing)
        If color Is Nothing Then color = New Color
        If ColorType = ColorOption.ColorType.STANDARD_COLOR Then
            For Each coloropt As ColorOption In color.option
                If coloropt.type = ColorOption.ColorType.STANDARD_COLOR.ToString() Then Exit Sub
            Next
        End If
        If ColorType = ColorOption.ColorType.STANDARD_MONOCHROME Then
            For Each coloropt As ColorOption In color.option
                If coloropt.type = ColorOption.ColorType.STANDARD_MONOCHROME.ToString() Then Exit Sub
            Next
        End If
        color.option.Add(New ColorOption(ColorType, Id, CustomDisplayName, [Default]))
    End Sub
    ''' <summary>
    ''' Creates an empty Color if needed, so the method never returns Nothing; changes to the
    ''' returned list change this description directly.
    ''' </summary>
    Public Function GetColorCollection() As List(Of ColorOption)
        If color Is Nothing Then color = New Color()
        Return color.option
    End Function
    ''' <summary>
    ''' Integer and Boolean parameters that default to Nothing arrive as 0 and False, so
    ''' AddMediaType() with no arguments passes NA_LETTER with zero width and height to MediaOption.
    ''' </summary>
    Public Sub AddMediaType(Optional ByVal Name As MediaOption.MediaName = MediaOption.MediaName.NA_LETTER, Optional ByVal WidthMicrons As Integer = Nothing, Optional ByVal HeightMicrons As Integer = Nothing, Optional ByVal customDisplayName As String = "", Optional ByVal ContinuousFeed As Boolean = Nothing, Optional ByVal [Default] As Boolean = Nothing, Optional ByVal VendorId As String = "")
        If media_size Is Nothing Then
            media_size = New MediaSize()
        End If
        media_size.option.Add(New MediaOption(Name, WidthMicrons, HeightMicrons, customDisplayName, ContinuousFeed, [Default], VendorId))
    End Sub
    ''' <summary>
    ''' Like GetColorCollection, it creates the container if needed and returns the live list.
    ''' </summary>
    Public Function GetMediaTypesCollection() As List(Of MediaOption)
        If media_size Is Nothing Then
            media_size = New MediaSize()
        End If
        Return media_size.option
    End Function
    ''' <summary>
    ''' Removes vendor capabilities that carry only a select payload with fewer than two options,
    ''' since a single option offers no choice; e.g. a capability whose only option is "Auto" is
    ''' dropped, while one with range data is kept regardless.
    ''' </summary>
    Public Sub DeleteSingletonCapabilities()
        Dim ToDelete As New List(Of VendorCapability)
        If vendor_capability Is Nothing Then Return
        For Each vc As VendorCapability In vendor_capability
            If vc.range_cap Is Nothing AndAlso vc.typed_value_cap Is Nothing AndAlso Not vc.select_cap Is Nothing Then
                If vc.select_cap.option.Count < 2 Then ToDelete.Add(vc)
            End If
        Next
        ' Removal runs after the scan because changing a List inside a For Each over it throws
        ' InvalidOperationException.
        For Each vc As VendorCapability In ToDelete
            vendor_capability.Remove(vc)
        Next
    End Sub
    ''' <summary>
    ''' Leaves exactly one default in each vendor select list and in the color list; dpi, media and
    ''' duplex only gain a default when none is set, and their extra defaults are not cleared.
    ''' </summary>
    Public Sub FixCapabilitiesDefaults()
        Dim nonedef As SelectOption = Nothing
        Dim nodupx As DuplexOption = Nothing

        If Not vendor_capability Is Nothing Then
            For Each vc As VendorCapability In vendor_capability
                If Not vc.select_cap Is Nothing Then
                    ' nonedef is reset for each capability, so a match from one capability cannot
                    ' become the default of the next.
                    nonedef = Nothing
                    Dim hasdef As Boolean = False
                    For Each sl As SelectOption In vc.select_cap.option
                        ' Because of ElseIf, only options that are not already default are tested
                        ' for "none" or "off", and the last match wins; e.g. options "Auto",
                        ' "Off", "None" with no default make "None" the default. ToLower makes the
                        ' test case-insensitive, and it also matches those letters inside longer
                        ' names.
                        If sl.is_default And Not hasdef Then
                            hasdef = True
                        ElseIf sl.is_default And hasdef Then
                            sl.is_default = False
                        ElseIf sl.display_name.ToLower().Contains("none") Or sl.display_name.ToLower().Contains("off") Then
                            nonedef = sl
                        End If
                    Next
                    If Not hasdef AndAlso Not nonedef Is Nothing Then nonedef.is_default = True
                    ' With neither a default nor a none/off option, the first option becomes
                    ' default; First() throws InvalidOperationException on an empty option list.
                    If Not hasdef AndAlso nonedef Is Nothing Then vc.select_cap.option.First().is_default = True
                End If
            Next
        End If

        If Not dpi Is Nothing Then
            Dim hasdef As Boolean = False
            Dim zerodpi As Boolean = False
            For Each dp As DpiOption In dpi.option
                If dp.is_default Then hasdef = True
                ' Or evaluates both sides, and any option with a zero horizontal or vertical value
                ' marks the whole set for removal.
                If dp.horizontal_dpi = 0 Or dp.vertical_dpi = 0 Then zerodpi = True
            Next
            If Not hasdef Then dpi.option.First().is_default = True
            ' Setting dpi to Nothing drops every dpi option, valid ones included, so ToString and
            ' later readers see no dpi section.
            If zerodpi Then dpi = Nothing
        End If

        If Not color Is Nothing Then
            Dim hasdef As Boolean = False
            For Each coko As ColorOption In color.option
                ' Order matters: the clearing test runs before hasdef is raised, so the first
                ' default survives and each later default is cleared.
                If coko.is_default And hasdef Then coko.is_default = False
                If coko.is_default And Not hasdef Then hasdef = True
            Next
            If Not hasdef Then color.option.First().is_default = True
        End If

        If Not media_size Is Nothing Then
            Dim hasdef As Boolean = False
            For Each ms As MediaOption In media_size.option
                If ms.is_default Then hasdef = True
            Next
            ' Media only gains a default when none exists, and several defaults are all kept.
            If Not hasdef Then media_size.option.First().is_default = True
        End If

        If Not duplex Is Nothing Then
            Dim hasdef As Boolean = False
            For Each dx As DuplexOption In duplex.option
                If dx.is_default Then hasdef = True
                ' nodupx keeps the last NO_DUPLEX seen; AddOption allows only one per type.
                If dx.type = DuplexOption.DuplexType.NO_DUPLEX.ToString Then nodupx = dx
            Next
            ' With no default set, NO_DUPLEX becomes the default, or the first option when the
            ' list has no NO_DUPLEX.
            If Not hasdef AndAlso Not nodupx Is Nothing Then nodupx.is_default = True
            If Not hasdef AndAlso nodupx Is Nothing Then duplex.option.First().is_default = True
        End If
    End Sub
    ''' <summary>
    ''' Returns the new capability, already in the list, so the caller can configure it with
    ''' SetRange, AddSelection or SetTypedValue.
    ''' </summary>
    Public Function AddVendorCapability(ByVal Id As String, ByVal DisplayName As String) As VendorCapability
        Dim vc As New VendorCapability(Id, DisplayName)
        If vendor_capability Is Nothing Then vendor_capability = New List(Of VendorCapability)
        vendor_capability.Add(vc)
        Return vc
    End Function
    ''' <summary>
    ''' Creates the ReverseOrder on the first call and otherwise overwrites its flag, so the last
    ''' call decides.
    ''' </summary>
    Public Sub SetReverse(ByVal ReverseOrder As Boolean)
        If Me.reverse_order Is Nothing Then Me.reverse_order = New ReverseOrder(ReverseOrder)
        Me.reverse_order.default = ReverseOrder
    End Sub

End Class
End Namespace
