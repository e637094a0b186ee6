' Converts between PatchCode enum values and their display text for the component-model type
' descriptor system, such as a property grid. Incoming strings are matched exactly and
' case-sensitively against fixed labels, except the none label, which is read from resources.
' Conversion to string reverses the same table. Both directions throw ArgumentOutOfRangeException
' outside that table, and any other source or destination type is passed to the base
' TypeConverter.
Imports System.ComponentModel
Imports Galtarix.SeparatorSheet.Forms

Public Class PatchCodeConverter
    Inherits TypeConverter

    ''' <summary>
    ''' Reporting string as a supported source is what makes callers send typed text to ConvertFrom;
    ''' every other source type defers to the base class.
    ''' </summary>
    Public Overrides Function CanConvertFrom(ByVal context As ITypeDescriptorContext, _
                                             ByVal sourceType As Type) As Boolean

        If sourceType Is GetType(System.String) Then
            Return True
        End If
        Return MyBase.CanConvertFrom(context, sourceType)
    End Function

    Public Overloads Overrides Function ConvertFrom(ByVal context As ITypeDescriptorContext, _
                                                    ByVal culture As Globalization.CultureInfo, _
                                                    ByVal value As Object) As Object

        If TypeOf value Is String Then
            Dim strText As String = CType(value, String)
            ' The none label comes from resources, so it can follow the UI culture, while the
            ' patch labels are literal and match the g_strPatch constants in Globals.
            If strText = My.Resources.strNone Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcNone
            ElseIf strText = "Patch I" Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchI
            ElseIf strText = "Patch II" Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchII
            ElseIf strText = "Patch III" Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchIII
            ElseIf strText = "Patch IV" Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchIV
            ElseIf strText = "Patch VI" Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchVI
            ElseIf strText = "Patch T" Then
                Return Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchT
            Else
                ' A string that differs only in case or spacing, e.g. "patch i", is rejected here
                ' rather than treated as pcNone.
                Throw New ArgumentOutOfRangeException("value", "Invalid patch code")
            End If
        End If
        Return MyBase.ConvertFrom(context, culture, value)
    End Function

    Public Overloads Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, _
                                                     ByVal destinationType As Type) As Boolean

        If destinationType Is GetType(System.String) Then
            Return True
        End If
        Return MyBase.CanConvertTo(context, destinationType)
    End Function

    Public Overloads Overrides Function ConvertTo(ByVal context As ITypeDescriptorContext, _
                                                  ByVal culture As Globalization.CultureInfo, _
                                                  ByVal value As Object, _
                                                  ByVal destinationType As Type) As Object
        If destinationType Is GetType(System.String) Then
            ' A value that cannot be converted to PatchCode fails in this CType before any case is
            ' tested.
            Select Case CType(value, Galtarix.SeparatorSheet.Forms.PatchCode)
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcNone
                    Return My.Resources.strNone
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchI
                    Return "Patch I"
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchII
                    Return "Patch II"
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchIII
                    Return "Patch III"
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchIV
                    Return "Patch IV"
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchVI
                    Return "Patch VI"
                Case Galtarix.SeparatorSheet.Forms.PatchCode.pcPatchT
                    Return "Patch T"
                ' An integer cast to PatchCode that is not one of the listed members reaches this
                ' branch and throws.
                Case Else
                    Throw New ArgumentOutOfRangeException("value", "Invalid patch code")
            End Select
        End If
        Return MyBase.ConvertTo(context, culture, value, destinationType)
    End Function
End Class
