Option Explicit On
Option Strict On
''' <summary>
''' Shared log settings and exception-text helpers. FilePath and BackupFilePath stay empty until
''' SetDefaultFilePaths runs.
''' </summary>
Public Class StatusLogging
    'Variables to help with logging.  These variables will be changed as the product is matured.
#Region "Logging Variables"
    Public Shared FilePath As String = ""
    Public Shared BackupFilePath As String = ""
    Public Shared RestartLogging As Boolean = False
#End Region
#Region "FilePath Functions"
    'Sets the file paths for the log file to the user's documents folder.
    Public Shared Sub SetDefaultFilePaths()
        Dim FilePathString As String

        FilePathString = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)
        FilePath = FilePathString & "\PPLog.log"
        'The backup file path ends in "BAK" so that when another log is created the old one can be renamed with a BAK extension
        'and not looked at as a readable text file.
        BackupFilePath = FilePathString & "\OldPPLog.bak"

    End Sub

#End Region
#Region "Public Logging Functions"
    'Writes a simple log message to the log file.
    Public Shared Function WriteSimpleLogMessage(ByVal SourceMessage As String) As Boolean
        ' Shorter overloads fill in an empty additional-info text and the OK level.
        Return WriteSimpleLogMessage(SourceMessage, "", StatusErrorLevels.OK)
    End Function

    'Writes a simple log message to the log file.
    Public Shared Function WriteSimpleLogMessage(ByVal SourceMessage As String, ByVal AdditionalInfoMessage As String) As Boolean
        Return WriteSimpleLogMessage(SourceMessage, AdditionalInfoMessage, StatusErrorLevels.OK)
    End Function

    'Writes a simple log message to the log file.                                                     
    Public Shared Function WriteSimpleLogMessage(ByVal SourceMessage As String, ByVal AdditionalInfoMessage As String, ByVal ErrorMessageLevel As StatusErrorLevels) As Boolean
        Dim ReturnValue As Boolean = False

        Return ReturnValue
    End Function

    'Writes a simple log message for the standard formatted exception message to the log file
    Public Shared Function WriteSimpleErrorLogMessage(ByVal SourceException As Exception) As Boolean
        ' Fixed leading message used when the caller supplies none.
        Return WriteSimpleErrorLogMessage("Error encountered in PK", SourceException)
    End Function

    'Writes a simple log message for the standard formatted exception message to the log file, with a starting message to 
    'add in front of the exception message.
    Public Shared Function WriteSimpleErrorLogMessage(ByVal SourceMessage As String, ByVal SourceException As Exception) As Boolean
        ' Exceptions are always logged at HardError. The full exception text is indented one
        ' level under the leading message.
        Return WriteSimpleLogMessage(SourceMessage, SharedLibrary.IndentTextBlock(GenerateFullExceptionMessage(SourceException, False), 1), StatusErrorLevels.HardError)
    End Function

    ''' <summary>
    ''' Writes the message and stack trace, then recurses into each inner exception. Each inner
    ''' exception is labelled and passed through IndentTextBlock, so deeper causes sit one level
    ''' further in. SourceException must not be Nothing.
    ''' </summary>
    Public Shared Function GenerateFullExceptionMessage(ByVal SourceException As Exception, ByVal IsInnerException As Boolean) As String
        Dim FinalMessage As String = ""

        If IsInnerException Then
            FinalMessage &= "Inner Exception:"
            FinalMessage &= vbCrLf
        End If

        ' A StackTrace of Nothing, as on an exception that was never thrown, concatenates as
        ' an empty string in VB.
        FinalMessage &= SourceException.Message & vbCrLf & SourceException.StackTrace

        If Not IsNothing(SourceException.InnerException) Then
            FinalMessage &= vbCrLf & SharedLibrary.IndentTextBlock(GenerateFullExceptionMessage(SourceException.InnerException, True), 1)
        End If

        Return FinalMessage
    End Function
#End Region
#Region "Binary Functions"
    'Placeholder for converting a string into binary; returns the string unchanged.
    Private Shared Function ConvertToBinary(ByVal SourceString As String) As String
        Return SourceString
    End Function

#End Region
End Class
