' Stand-in for Microsoft.Communications.Contacts (the managed wrapper of the Windows Contacts
' API), which Linux lacks. Like Windows Contacts it reads the *.contact files (Windows Contacts
' XML) of the user's Contacts folder (~/Contacts); with no such folder there are no contacts.
' Only the formatted names and the phone numbers with their labels are read.
Imports System.Collections.Generic
Imports System.IO
Imports System.Xml.Linq

Public Class ContactManager

    Public Function GetContactCollection() As ContactCollection
        Dim contacts As New List(Of Contact)
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "Contacts")
        If Directory.Exists(folder) Then
            For Each file As String In Directory.GetFiles(folder, "*.contact")
                contacts.Add(New Contact(XDocument.Load(file)))
            Next
        End If
        Return New ContactCollection(contacts)
    End Function

End Class

Public Class ContactCollection
    Implements IEnumerable(Of Contact)

    Private ReadOnly mContacts As List(Of Contact)

    Friend Sub New(ByVal contacts As List(Of Contact))
        mContacts = contacts
    End Sub

    Public Function GetEnumerator() As IEnumerator(Of Contact) Implements IEnumerable(Of Contact).GetEnumerator
        Return mContacts.GetEnumerator()
    End Function

    Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
        Return GetEnumerator()
    End Function

End Class

Public Class Contact

    Public ReadOnly Property Names As New List(Of Name)
    Public ReadOnly Property PhoneNumbers As New PhoneNumberCollection

    ''' <summary>
    ''' Reads the elements by local name, whatever namespace prefix the file uses.
    ''' </summary>
    Friend Sub New(ByVal document As XDocument)
        For Each element As XElement In document.Descendants()
            Select Case element.Name.LocalName
                Case "FormattedName"
                    Names.Add(New Name With {.FormattedName = element.Value})
                Case "PhoneNumber"
                    Dim phone As New PhoneNumber
                    For Each child As XElement In element.Descendants()
                        If child.Name.LocalName = "Number" Then phone.Number = child.Value
                        If child.Name.LocalName = "Label" Then phone.Labels.Add(child.Value)
                    Next
                    PhoneNumbers.Add(phone)
            End Select
        Next
    End Sub

End Class

Public Class Name

    Public Property FormattedName As String = ""

End Class

Public Class PhoneNumber

    Public Property Number As String = ""
    Friend ReadOnly Labels As New List(Of String)

End Class

Public Class PhoneNumberCollection

    Private ReadOnly mNumbers As New List(Of PhoneNumber)

    Friend Sub Add(ByVal phone As PhoneNumber)
        mNumbers.Add(phone)
    End Sub

    ''' <summary>
    ''' The first number that has all the given labels (ignoring case); an empty number if none
    ''' has.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal label As String, ByVal ParamArray otherLabels As String()) As PhoneNumber
        Get
            Dim labels As String() = otherLabels.Concat({label}).ToArray
            For Each phone As PhoneNumber In mNumbers
                If labels.All(Function(wanted) phone.Labels.Contains(wanted, StringComparer.OrdinalIgnoreCase)) Then Return phone
            Next
            Return New PhoneNumber
        End Get
    End Property

End Class
