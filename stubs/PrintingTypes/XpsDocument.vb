' Stand-in for WPF's XPS package writer types (System.Windows.Xps.Packaging in ReachFramework.dll),
' which Mono lacks. Writing an XPS package needs WPF: the XpsDocument constructor throws
' NotSupportedException, so the writer interfaces below are only declared for the callers.
Imports System.IO

Namespace System.Windows.Xps.Packaging

    Public Enum XpsImageType
        PngImageType = 0
    End Enum

    Public Class XpsDocument

        Public Sub New(ByVal path As String, ByVal packageAccess As FileAccess)
            Throw New NotSupportedException("Writing the XPS document " & path & " needs WPF.")
        End Sub

        Public Function AddFixedDocumentSequence() As IXpsFixedDocumentSequenceWriter
            Throw New NotSupportedException()
        End Function

        Public Sub Close()
        End Sub

    End Class

    Public Interface IXpsFixedDocumentSequenceWriter
        Function AddFixedDocument() As IXpsFixedDocumentWriter
        Sub Commit()
    End Interface

    Public Interface IXpsFixedDocumentWriter
        Function AddFixedPage() As IXpsFixedPageWriter
        Sub Commit()
    End Interface

    Public Interface IXpsFixedPageWriter
        ReadOnly Property XmlWriter As System.Xml.XmlWriter
        Function AddImage(ByVal imageType As XpsImageType) As XpsResource
        Sub Commit()
    End Interface

    Public MustInherit Class XpsResource
        Public MustOverride ReadOnly Property Uri As Uri
        Public MustOverride Function GetStream() As Stream
        Public MustOverride Sub Commit()
    End Class

End Namespace
