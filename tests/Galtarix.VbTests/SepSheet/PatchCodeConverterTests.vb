Imports Galtarix.SepSheet
Imports Galtarix.SeparatorSheet.Forms

Public Class PatchCodeConverterTests
    <Fact>
    Public Sub EveryPatchCodeSurvivesARoundTripThroughItsName()
        Dim oConverter As New PatchCodeConverter()
        ' Each of the seven listed codes converts to a name and back to the same value.
        For Each eCode As PatchCode In {PatchCode.pcNone, PatchCode.pcPatchI, PatchCode.pcPatchII, PatchCode.pcPatchIII,
                                         PatchCode.pcPatchIV, PatchCode.pcPatchVI, PatchCode.pcPatchT}
            Dim strName As String = CStr(oConverter.ConvertTo(Nothing, Nothing, eCode, GetType(String)))
            Assert.Equal(eCode, oConverter.ConvertFrom(Nothing, Nothing, strName))
        Next
        ' pcNone's name is "None".
        Assert.Equal("None", oConverter.ConvertTo(Nothing, Nothing, PatchCode.pcNone, GetType(String)))
    End Sub

    <Fact>
    Public Sub AnUnknownNameOrCodeIsRefused()
        Dim oConverter As New PatchCodeConverter()
        ' Both directions throw: the name "Patch V" matches no code, and PatchCode value 2 has no
        ' name in the converter.
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() oConverter.ConvertFrom(Nothing, Nothing, "Patch V"))
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() oConverter.ConvertTo(Nothing, Nothing, CType(2, PatchCode), GetType(String)))
    End Sub
End Class
