' Reads the eight-byte prefix of a metafile record: its stream offset, a 32-bit type and a 32-bit
' size.
Option Compare Text
Imports System.Drawing.Imaging
Public Class EMFRecord
    Private _Seek As Long
    Private _Type As Integer
    Private _Size As Integer

    Public ReadOnly Property Type() As EmfPlusRecordType
        Get
            ' Integer type code returned as EmfPlusRecordType.
            Return _Type
        End Get
    End Property

    Public ReadOnly Property Size() As Integer
        Get
            Return _Size
        End Get
    End Property

    Public ReadOnly Property Seek() As Long
        Get
            Return _Seek
        End Get
    End Property

    Public Sub New(ByVal SpoolBinaryReader As IO.BinaryReader)

        With SpoolBinaryReader
            ' Captured before the two reads advance the stream by eight bytes. The record body is
            ' not consumed, so skipping it is left to the caller, for example by seeking to Seek +
            ' Size.
            _Seek = .BaseStream.Position

            _Type = .ReadInt32
            _Size = .ReadInt32

        End With

    End Sub
End Class
