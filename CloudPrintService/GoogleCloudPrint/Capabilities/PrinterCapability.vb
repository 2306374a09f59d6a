Namespace GoogleCloudPrint.Capabilities

    ''' <summary>
    ''' One capability read from a printer. ToString lists only the fields that are not empty.
    ''' </summary>
    Public Class PrinterCapability
        ''' <summary>
        ''' Every string field starts as "" so that ToString can test Length without a null check;
        ''' ToString prints only Name, Type, SelectionType, DisplayName, UIType, DataType, Value and
        ''' DefaultValue, and the other fields hold data that never appears in its output.
        ''' </summary>
        Public Name As String = ""
        Public Type As String = ""
        Public SelectionType As String = ""
        Public DisplayName As String = ""
        Public Value As String = ""
        Public UIType As String = ""
        Public Mandatory As String = ""
        Public Multiple As String = ""
        Public DataType As String = ""
        Public MinValue As String = ""
        Public maxValue As String = ""
        Public DefaultValue As String = ""
        Public UnitType As String = ""
        Public MinLength As String = ""
        Public MaxLength As String = ""
        Public Options As List(Of PrinterOption)

        Public Overrides Function ToString() As String

            ' Each printed field goes on its own line, with its label padded so the colons line up
            ' under the header; for example, Name "A4" adds the line "         name:A4".
            Dim retstr As String = "---- Capability ------------------------"
            ' A nonzero Length counts as True. The fields start as "", so only a field later set
            ' to Nothing would throw here.
            If Name.Length Then
                retstr &= vbCrLf & "         name:" & Name.ToString
            End If
            If Type.Length Then
                retstr &= vbCrLf & "         type:" & Type.ToString
            End If
            If SelectionType.Length Then
                retstr &= vbCrLf & "selectiontype:" & SelectionType.ToString
            End If
            If DisplayName.Length Then
                retstr &= vbCrLf & "  displayname:" & DisplayName.ToString
            End If
            If UIType.Length Then
                retstr &= vbCrLf & "       uitype:" & UIType.ToString
            End If
            If DataType.Length Then
                retstr &= vbCrLf & "     datatype:" & DataType.ToString
            End If
            ' Value is printed even when it is empty.
            retstr &= vbCrLf & "        value:" & Value.ToString
            If DefaultValue.Length Then
                retstr &= vbCrLf & " defaultvalue:" & DefaultValue.ToString
            End If
            ' Options has no initial list and stays Nothing until it is assigned.
            If Options IsNot Nothing Then
                For Each Option1 In Options
                    ' A blank line separates each option block, and each option's own ToString
                    ' appends its scored property, so the text nests three levels deep.
                    retstr &= vbCrLf & vbCrLf & Option1.ToString
                Next
            End If

            Return retstr

        End Function

    End Class

    ''' <summary>
    ''' One selectable choice of a capability, shown as text by ToString in the same way as
    ''' PrinterCapability.
    ''' </summary>
    Public Class PrinterOption

        Public Name As String = ""
        Public DisplayName As String = ""
        ''' <summary>
        ''' Default is a Boolean, so ToString prints it only when it is True and prints nothing for
        ''' False.
        ''' </summary>
        Public [Default] As Boolean
        Public IdentityOption As String = ""
        Public MediaSizeHeight As String = ""
        Public MediaSizeWidth As String = ""
        Public ResolutionX As String = ""
        Public ResolutionY As String = ""
        ''' <summary>
        ''' PrinterOption sits outside SubmitCapabilities, so this type is the namespace-level
        ''' ScoredProperty defined below, not the nested one used for submitting.
        ''' </summary>
        Public ScoredProperty As ScoredProperty = Nothing

        Public Overrides Function ToString() As String

            Dim retstr As String = "---- Option ----------------------------"
            If Name.Length Then
                retstr &= vbCrLf & "           name:" & Name.ToString
            End If
            If DisplayName.Length Then
                retstr &= vbCrLf & "    displayname:" & DisplayName.ToString
            End If
            If [Default] Then
                retstr &= vbCrLf & "        default:" & [Default].ToString
            End If
            ' IdentityOption is the only field here that is checked for Nothing.
            If IdentityOption IsNot Nothing AndAlso IdentityOption.Length <> 0 Then
                retstr &= vbCrLf & " identityoption:" & IdentityOption.ToString
            End If
            If MediaSizeHeight.Length Then
                retstr &= vbCrLf & "mediasizeheight:" & MediaSizeHeight.ToString
            End If
            If MediaSizeWidth.Length Then
                retstr &= vbCrLf & " mediasizewidth:" & MediaSizeWidth.ToString
            End If
            If ResolutionX.Length Then
                retstr &= vbCrLf & "    resolutionX:" & ResolutionX.ToString
            End If
            If ResolutionY.Length Then
                retstr &= vbCrLf & "    resolutionY:" & ResolutionY.ToString
            End If
            ' Left as Nothing unless something assigns it, so an option with no scored property
            ' prints only its own fields.
            If ScoredProperty IsNot Nothing Then
                retstr &= vbCrLf & vbCrLf & ScoredProperty.ToString
            End If

            Return retstr

        End Function

    End Class

    ''' <summary>
    ''' Text form of a scored property read from a printer; FeedType is stored but ToString does not
    ''' print it.
    ''' </summary>
    Public Class ScoredProperty

        Public Name As String = ""
        Public Value As String = ""
        Public Type As String = ""
        Public ResolutionX As String = ""
        Public ResolutionY As String = ""
        Public PagesPerSheet As String = ""
        Public FeedType As String = ""
        Public MediaSizeWidth As String = ""
        Public MediaSizeHeight As String = ""

        Public Overrides Function ToString() As String

            Dim retstr As String = "---- Scored Property ---------------"
            If Name.Length Then
                retstr &= vbCrLf & "         name:" & Name.ToString
            End If
            If Value.Length Then
                retstr &= vbCrLf & "        value:" & Value.ToString
            End If
            If Type.Length Then
                retstr &= vbCrLf & "         type:" & Type.ToString
            End If
            If ResolutionX.Length Then
                retstr &= vbCrLf & "  resolutionX:" & ResolutionX.ToString
            End If
            If ResolutionY.Length Then
                retstr &= vbCrLf & "  resolutionY:" & ResolutionY.ToString
            End If
            If PagesPerSheet.Length Then
                retstr &= vbCrLf & "  pagespersheet:" & PagesPerSheet.ToString
            End If
            If MediaSizeWidth.Length Then
                retstr &= vbCrLf & " mediasizewidth:" & MediaSizeWidth.ToString
            End If
            If MediaSizeHeight.Length Then
                retstr &= vbCrLf & "mediasizeheight:" & MediaSizeHeight.ToString
            End If

            Return retstr

        End Function

    End Class

    ''' <summary>
    ''' Builds the capabilities sent with a job. The caller adds capabilities, adds options to the
    ''' returned capability, adds properties to the returned option, then calls Json to serialize
    ''' the whole tree.
    ''' </summary>
    Public Class SubmitCapabilities

        ''' <summary>
        ''' Capabilities appear in the JSON in the order they were added; names are not checked for
        ''' duplicates, so adding the same name twice writes two entries.
        ''' </summary>
        Public Capabilities As New List(Of SubmitCapability)

        ''' <summary>
        ''' Returns the same instance that was added to the list, so options added to it appear in
        ''' Json.
        ''' </summary>
        Public Function AddCapability(Name As String, Type As String) As SubmitCapability
            Dim Capability As New SubmitCapability(Name, Type)
            Capabilities.Add(Capability)
            Return Capability
        End Function

        ''' <summary>
        ''' With a non-empty Value, Json writes a "value" field for this capability; an empty Value
        ''' gives the same output as the two-argument overload.
        ''' </summary>
        Public Function AddCapability(Name As String, Type As String, Value As String) As SubmitCapability
            Dim Capability As New SubmitCapability(Name, Type, Value)
            Capabilities.Add(Capability)
            Return Capability
        End Function

        ''' <summary>
        ''' Builds the capabilities JSON by hand. For example, one capability "n" of type "t" with
        ''' option "A4", scored property x=1 and plain property y=2 gives
        ''' {"capabilities":[{"name":"n","type":"t","options":[{"name":"A4","scoredProperties":{"x":"1"},"y":"2"}]}]}.
        ''' With no capabilities the result is {"capabilities":[]}.
        ''' </summary>
        Public Function Json()

            ' Cleared after the first capability is written, so a comma goes before each later
            ' capability and none before the first.
            Dim first As Boolean = True
            ' Declared as Object, so each += joins two strings at run time. Json has no declared
            ' return type, so it returns this String typed as Object.
            Dim jsonText As Object = "{""capabilities"":["

            For Each capability As SubmitCapability In Capabilities
                If Not first Then jsonText += ","
                jsonText += "{"
                ' Name and Type are always written, so every object in the array has at least
                ' these two keys, even when they are empty strings.
                jsonText += """name"":""" & capability.Name & """"
                jsonText += ",""type"":""" & capability.Type & """"
                ' An empty value is left out. Options and scoredProperties are also left out when
                ' their lists are empty.
                If Not capability.Value.Length = 0 Then
                    jsonText += ",""value"":""" & capability.Value & """"
                End If
                ' Options is created with each SubmitCapability, so Count can be read without a
                ' null check.
                If Not capability.Options.Count = 0 Then
                    jsonText += ",""options"":["
                    For Each [option] As SubmitOption In capability.Options
                        jsonText += "{"
                        jsonText += """name"":""" & [option].Name & """"
                        If Not [option].Properties.Count = 0 Then
                            jsonText += ",""scoredProperties"":{"
                            ' Scored properties use their own first flag, so commas go only
                            ' between keys inside the scoredProperties object; for example, x and
                            ' y give {"x":"1","y":"2"}.
                            Dim firstprop = True
                            ' Inside SubmitCapabilities this name refers to the nested
                            ' ScoredProperty class, not to Capabilities.ScoredProperty.
                            For Each prop As ScoredProperty In [option].Properties
                                If Not firstprop Then jsonText += ","
                                ' Each scored property becomes a key of an object, not an array
                                ' item, so two properties with the same name produce duplicate
                                ' keys.
                                jsonText += """" & prop.Name & """:""" & prop.Value & """"
                                firstprop = False
                            Next
                            jsonText += "}"
                        End If
                        ' Each plain property starts with a comma, which is valid because "name"
                        ' is always written first. Plain properties sit directly on the option,
                        ' beside scoredProperties.
                        If Not [option].PlainProperties.Count = 0 Then
                            Dim firstprop = True
                            For Each prop As PlainProperty In [option].PlainProperties
                                jsonText += ","
                                jsonText += """" & prop.Name & """:""" & prop.Value & """"
                                firstprop = False
                            Next
                        End If
                        ' Closes the option object after its name, scored properties and plain
                        ' properties, in that fixed order.
                        jsonText += "}"
                    Next
                    jsonText += "]"
                End If
                jsonText += "}"
                ' Set only after the whole capability object is written, so the comma test at the
                ' top of the next loop sees the right state.
                first = False
            Next
            ' Closes both the array and the outer object; with nothing added, the loop never runs
            ' and the result is just the opening text plus "]}".
            jsonText += "]}"

            Return jsonText

        End Function

        ''' <summary>
        ''' Nested here, so its Options list holds the nested SubmitOption type, and each instance
        ''' gets its own new list.
        ''' </summary>
        Public Class SubmitCapability
            Public Sub New(Name As String, Type As String)
                Me.Name = Name
                Me.Type = Type
            End Sub

            Public Sub New(Name As String, Type As String, Value As String)
                Me.Name = Name
                Me.Type = Type
                Me.Value = Value
            End Sub
            Public Name As String = ""
            Public Type As String = ""
            Public Value As String = ""
            ''' <summary>
            ''' Json writes options in list order and leaves out the "options" key when this list is
            ''' empty.
            ''' </summary>
            Public Options As New List(Of SubmitOption)
            ''' <summary>
            ''' Returns the instance that was added, so properties set on it later still appear in
            ''' Json.
            ''' </summary>
            Public Function AddOption(Name As String) As SubmitOption
                Dim Option1 As New SubmitOption(Name)
                Options.Add(Option1)
                Return Option1
            End Function
        End Class


        ''' <summary>
        ''' Holds two separate lists because Json writes them in different places: scored properties
        ''' go inside a "scoredProperties" object, and plain properties go as keys directly on the
        ''' option.
        ''' </summary>
        Public Class SubmitOption
            Sub New(Name As String)
                Me.Name = Name
            End Sub
            Public Name As String = ""
            Public Properties As New List(Of ScoredProperty)
            Public PlainProperties As New List(Of PlainProperty)
            ''' <summary>
            ''' Without a Value the property is written as "".
            ''' </summary>
            Public Function AddScoredProperty(Name As String, Optional Value As String = "") As ScoredProperty
                Dim Property1 As New ScoredProperty(Name, Value)
                Properties.Add(Property1)
                Return Property1
            End Function
            ''' <summary>
            ''' Like AddScoredProperty, but the pair is written straight onto the option object
            ''' instead of inside scoredProperties.
            ''' </summary>
            Public Function AddPlainProperty(Name As String, Optional Value As String = "") As PlainProperty
                Dim Property1 As New PlainProperty(Name, Value)
                PlainProperties.Add(Property1)
                Return Property1
            End Function
        End Class


        ''' <summary>
        ''' Holds only a name and value, which Json writes as one "name":"value" pair; the name
        ''' shadows the namespace-level ScoredProperty for all code inside SubmitCapabilities.
        ''' </summary>
        Public Class ScoredProperty
            Sub New(Name As String, Optional Value As String = "")
                Me.Name = Name
                Me.Value = Value
            End Sub
            Public Name As String = ""
            Public Value As String = ""
        End Class


        ''' <summary>
        ''' Same shape as the nested ScoredProperty, but kept as a separate type so Json can tell
        ''' the two kinds apart by the list each one is in.
        ''' </summary>
        Public Class PlainProperty
            Sub New(Name As String, Optional Value As String = "")
                Me.Name = Name
                Me.Value = Value
            End Sub
            Public Name As String = ""
            Public Value As String = ""
        End Class


    End Class


End Namespace
