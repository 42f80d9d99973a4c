Imports Xunit

Public Class RuleTests

    <Fact>
    Public Sub GetIntJoinsLowAndHighByteAsSignedValue()
        Assert.Equal(16, GlobalVariables.getInt(&H10, &H0))
        Assert.Equal(32767, GlobalVariables.getInt(&HFF, &H7F))
        ' FF FF gives 65535 - 65535 + 1 = 1, negated to -1; 7F has bit 7 clear, so 32767 stays.
        Assert.Equal(-1, GlobalVariables.getInt(&HFF, &HFF))
        Assert.Equal(-2, GlobalVariables.getInt(&HFE, &HFF))
        Assert.Equal(-32768, GlobalVariables.getInt(&H0, &H80))
    End Sub

    <Fact>
    Public Sub ExamineBitTellsWhetherTheBitIsSet()
        ' Bit 7 is mask 128, bit 0 mask 1.
        Assert.True(GlobalVariables.ExamineBit(&H80, 7))
        Assert.False(GlobalVariables.ExamineBit(&H7F, 7))
        Assert.True(GlobalVariables.ExamineBit(&H1, 0))
        Assert.False(GlobalVariables.ExamineBit(&HFE, 0))
    End Sub

End Class
