Imports AlleVia.SMAP.Base
Imports Xunit

Public Class LogManTests
    <Fact>
    Public Sub FileLogManWritesItsLogFile()
        Dim folder As String = IO.Path.Combine(IO.Path.GetTempPath(), "vb004-log-" & Guid.NewGuid().ToString("N"))
        Try
            ' The name " run " is trimmed and given ".log", so the log path is folder\run.log.
            Using lm As New FileLogMan(folder, " run ")
                lm.Log("first line")
                lm.Log("a warning", MsgBoxStyle.Exclamation)
                ' This call asks only for MSG Or BOX, so it must not reach the file, which is why
                ' exactly two lines are expected below.
                lm.Log("only for the box", MsgBoxStyle.OkOnly, LogMan.LOG_MODE.MSG Or LogMan.LOG_MODE.BOX)
                Assert.Equal(IO.Path.Combine(folder, "run.log"), lm.strFile)
            End Using
            ' The file is read only after Using has disposed the logger.
            Dim lines As String() = IO.File.ReadAllLines(IO.Path.Combine(folder, "run.log"))
            Assert.Equal(2, lines.Length)
            Assert.EndsWith(" first line", lines(0))
            ' Only the line endings are checked: warnings carry a "[WARNING]" tag and plain lines
            ' carry none.
            Assert.EndsWith(" [WARNING] a warning", lines(1))
        Finally
            If IO.Directory.Exists(folder) Then IO.Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub ExceptionsGoToTheLogAndMemoryDumpsToAFile()
        Dim file As String = IO.Path.GetTempFileName()
        Try
            Dim mem As New MemoryLogMan()
            ' MemoryLogMan keeps the exception message in memory with an "[ERROR]" tag until Dump
            ' writes it to the file.
            mem.Log(New InvalidOperationException("broken"))
            mem.Dump(file)
            Assert.Contains("[ERROR] broken", IO.File.ReadAllText(file))
            ' ExceptionLogMan throws the logged LangException instead of storing it.
            Assert.Throws(Of LangException)(Sub() Call New ExceptionLogMan().Log(New LangException("x")))
        Finally
            IO.File.Delete(file)
        End Try
    End Sub

    <Fact>
    Public Sub SafeLoggerWritesItsFirstMessage()
        Dim file As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".txt")
        Try
            Dim logger As New XLog_Logger_SAFE(file, "run")
            logger.OnInformation("src", "first message")
            Assert.Contains("src" & vbTab & "first message", IO.File.ReadAllText(file))
            ' It stays registered, so a later message still reaches it.
            Log.LogWarning("src", "second message")
            Assert.Contains("src" & vbTab & "second message", IO.File.ReadAllText(file))
            ' Deregistering stops the shared Log from writing to this file after it is deleted.
            logger.DeRegister()
        Finally
            IO.File.Delete(file)
        End Try
    End Sub
End Class
