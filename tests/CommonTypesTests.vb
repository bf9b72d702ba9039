' Checks three CommonLibrary helpers: AES_Encryptor's round trip, ManagementDate's epoch
' conversion and Logger's level filter, the last by capturing Console output.
Imports System.IO
Imports CommonLibrary
Imports Xunit

' The rules that the stored secrets, the scan dates and the log rest on.
Public Class CommonTypesTests

    <Fact>
    Public Sub Aes_RoundTrip_EmptyStaysEmpty_WrongKeyGivesEmpty()
        Dim aes As New AES_Encryptor()
        Dim cipher = aes.AES_Encrypt("s3cret pw", "key-one")
        Assert.NotEqual("s3cret pw", cipher)
        ' The same text and key give the same cipher twice, so encryption carries no per-call
        ' randomness.
        Assert.Equal(cipher, aes.AES_Encrypt("s3cret pw", "key-one"))
        Assert.Equal("s3cret pw", aes.AES_Decrypt(cipher, "key-one"))
        Assert.Equal("", aes.AES_Decrypt("", "key-one"))
        ' A wrong key yields an empty string, not an exception.
        Assert.Equal("", aes.AES_Decrypt(cipher, "key-two"))
    End Sub

    <Fact>
    Public Sub Epoch_RoundTripToTheSecond()
        Dim d As New DateTime(2026, 3, 29, 2, 30, 15)
        Dim epoch = ManagementDate.DateTimeToEpoch(d)
        ' The epoch start converts to 0, so no time-zone offset is applied.
        Assert.Equal(0, CInt(ManagementDate.DateTimeToEpoch(New DateTime(1970, 1, 1))))
        Assert.Equal(d, ManagementDate.EpochToDateTime(epoch))
    End Sub

    <Fact>
    Public Sub Log_WritesOnlyUpToTheSetLevel()
        Dim saved = Console.Out
        Dim out As New StringWriter()
        Console.SetOut(out)
        Try
            Logger.SetLogLevel("LOG_ERR")
            Logger.Log(Logger.ErrorLevel.LOG_INFO, "info-line")
            Logger.Log(Logger.ErrorLevel.LOG_CRIT, "crit-line")
            Logger.SetLogLevel(Logger.ErrorLevel.LOG_DEBUG)
            Logger.Log(Logger.ErrorLevel.LOG_DEBUG, "debug-line")
        Finally
            Console.SetOut(saved)
            ' Console and log level are shared state, so both are restored even if a Log call
            ' throws.
            Logger.SetLogLevel("LOG_INFO")
        End Try
        Dim text = out.ToString()
        Assert.DoesNotContain("info-line", text)
        Assert.Contains("crit-line", text)
        Assert.Contains("debug-line", text)
    End Sub
End Class
