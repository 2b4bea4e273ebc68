Imports System.Threading

''' <summary>The string and array helpers of modXCFStrings and modXCFUtilities.</summary>
Public Class HelperTests

    <Fact>
    Public Sub TagReplace_ReplacesClosedBlocksAndStopsAtAnOpenTag()
        Dim result As String = Nothing
        ' Run on a background thread, a TagReplace that never returns makes Join fail after five
        ' seconds instead of hanging the run; the expected text shows <B>…</b> matched across case
        ' and the unclosed <b> kept.
        Dim worker As New Thread(Sub() result = TagReplace("<B>1</b> <b>2", "b", "X"))
        worker.IsBackground = True
        worker.Start()

        Assert.True(worker.Join(5000))
        Assert.Equal("X <b>2", result)
    End Sub

    <Fact>
    Public Sub StrGetReal_GivesTheFractionTheNumbersSign()
        Assert.Equal(2.25, strGetReal("2.25"), 9)
        Assert.Equal(-1.5, strGetReal("-1.5"), 9)
    End Sub

    <Fact>
    Public Sub AppendArrayByte_AppendsAfterTheLastByte()
        Dim target() As Byte = {1, 2}
        AppendArrayByte(target, New Byte() {3, 4})
        Assert.Equal(New Byte() {1, 2, 3, 4}, target)

        ' Through ByRef, a Nothing target comes back holding only the appended bytes.
        Dim unallocated() As Byte = Nothing
        AppendArrayByte(unallocated, New Byte() {5})
        Assert.Equal(New Byte() {5}, unallocated)
    End Sub

End Class
