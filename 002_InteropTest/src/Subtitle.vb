''' <summary>
''' Holds one subtitle's in and out times as strings, its text, comments and formatting values; as a
''' Structure, assigning it copies every field.
''' </summary>
Public Structure Subtitle
    Public TimeIn As String
    Public TimeOut As String
    Public Text As String
    Public Comments As String
    Public Alignment As Integer
    Public Row As Integer
    Public Italic As Boolean
    Public Outline As Integer
    Public Colour As Double
    Public selected As Boolean
End Structure
