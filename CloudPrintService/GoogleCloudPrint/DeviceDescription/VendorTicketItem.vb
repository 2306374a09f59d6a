Option Compare Text

Namespace GoogleCloudPrint.DeviceDescription
' * Specifies a job option for the printer identified by a string id and 
' * a string value.
' * Vendor ticket items allow clients to customize print job options 
' * for a printer's vendor-specific options. A vendor ticket item 
' * describes a single vendor-specific print job option, as in
' * <vendor_ticket_item>
' *   <id>finishing_holes</id>
' *   <value>four hole punch</value>
' *</vendor_ticket_item>
' * The id and value that make up the vendor ticket item are obtained
' * respectively from the id attribute and the option element of VendorTicketItem
' * in the XML for a printer:
' *<VendorTicketItem id="finishing_holes">
' *  <displayName>Hole Punch</option>
' *  <option displayName="Two Hole Punch">two hole punch</option>
' *  <option displayName="Four Hole Punch">four hole punch</option>
' *</VendorTicketItem>

Public Class VendorTicketItem
    '     * The id attribute of the printer description element VendorTicketItem.
    Public id As String = ""
    '     * The option element for a printer description element VendorTicketItem.
    Public value As String = ""

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Id and value are stored as given, e.g. id "finishing_holes" with value "four hole punch".
    ''' </summary>
    Public Sub New(ByVal Id As String, ByVal Value As String)
        Me.id = Id
        Me.value = Value
    End Sub

    Public Overrides Function ToString() As String
        ' Both fields must be non-Nothing here because ToString is called on each. The
        ' empty-string field defaults satisfy that.
        Return "    vendor: id=" + id.ToString() + ";value=" + value.ToString() + vbNewLine
    End Function

End Class
End Namespace
