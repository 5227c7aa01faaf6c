Option Strict On
Option Explicit On

Imports System.IO

Namespace AppController
Public Class ApplicationTraceListener
    Inherits TextWriterTraceListener

    Private _LogFileName As String

    Public Sub New(ByVal logFileName As String, ByVal traceListenerName As String)
        ' The base TextWriterTraceListener creates the writer for this file; the path is also kept
        ' so callers can read it through LogFileName.
        MyBase.New(logFileName, traceListenerName)
        _LogFileName = logFileName
    End Sub

    Public ReadOnly Property LogFileName() As String
        Get
            Return _LogFileName
        End Get
    End Property

    Public Overrides Sub Write(ByVal msg As String)
        ' The single-argument overloads forward with an empty methodInfo, which formatedLogEntry
        ' treats as having no method tag.
        Write(msg, "")
    End Sub

    Public Overloads Overrides Sub Write(ByVal msg As String, ByVal methodInfo As String)
        ' Flushing after each entry makes it appear in the file at once, at the cost of a disk
        ' write per message.
        MyBase.Write(formatedLogEntry(msg, methodInfo))
        MyBase.Flush()
    End Sub

    Public Overrides Sub WriteLine(ByVal msg As String)
        WriteLine(msg, "")
    End Sub

    Public Overloads Overrides Sub WriteLine(ByVal msg As String, ByVal methodInfo As String)
        ' The service's watcher handlers log from their own threads at the same time.
        SyncLock Me
            MyBase.WriteLine(formatedLogEntry(msg, methodInfo))
            MyBase.Flush()
        End SyncLock
    End Sub

    Public Sub WriteApplicationStart()

        ' The start banner opens a block and the matching exit, completed or stop method closes it
        ' with a plain dashed line, so each pair should be called in order to keep blocks
        ' readable.
        MyBase.WriteLine("--DESKTOP--------------------------------------------------------------------------------------------------------------------------------------------------")
        ' Product and company names come from assembly info, while the version is a fixed literal
        ' in each banner, so all six banners must be edited together when it changes.
        MyBase.WriteLine(formatedLogEntry(String.Format("APP START   :  {0} ({1})  Published by {2}", My.Application.Info.ProductName, "2.0.9.3", My.Application.Info.CompanyName), ""))
        MyBase.Flush()

    End Sub

    Public Sub WriteApplicationExit()

        MyBase.WriteLine(formatedLogEntry(String.Format("APP SHUTDOWN:  {0} ({1})  Published by {2}", My.Application.Info.ProductName, "2.0.9.3", My.Application.Info.CompanyName), ""))
        MyBase.WriteLine("-----------------------------------------------------------------------------------------------------------------------------------------------------------")
        MyBase.Flush()

    End Sub

    Public Sub WriteUpdateStart()

        MyBase.WriteLine("--UPDATE---------------------------------------------------------------------------------------------------------------------------------------------------")
        MyBase.WriteLine(formatedLogEntry(String.Format("UPDATE START   :  {0} ({1})  Published by {2}", My.Application.Info.ProductName, "2.0.9.3", My.Application.Info.CompanyName), ""))
        MyBase.Flush()

    End Sub

    Public Sub WriteUpdateCompleted()

        MyBase.WriteLine(formatedLogEntry(String.Format("UPDATE COMPLETE:  {0} ({1})  Published by {2}", My.Application.Info.ProductName, "2.0.9.3", My.Application.Info.CompanyName), ""))
        MyBase.WriteLine("-----------------------------------------------------------------------------------------------------------------------------------------------------------")
        MyBase.Flush()

    End Sub

    Public Sub WriteServiceStart()

        MyBase.WriteLine("--SERVICE--------------------------------------------------------------------------------------------------------------------------------------------------")
        MyBase.WriteLine(formatedLogEntry(String.Format("SERVICE START:  {0} ({1})  Published by {2}", My.Application.Info.ProductName, "2.0.9.3", My.Application.Info.CompanyName), ""))
        MyBase.Flush()

    End Sub

    Public Sub WriteServiceStop()

        MyBase.WriteLine(formatedLogEntry(String.Format("SERVICE STOP :  {0} ({1})  Published by {2}", My.Application.Info.ProductName, "2.0.9.3", My.Application.Info.CompanyName), ""))
        MyBase.WriteLine("-----------------------------------------------------------------------------------------------------------------------------------------------------------")
        MyBase.Flush()

    End Sub

    Public Sub WriteApplicationException(ByVal msg As String, ByVal ex As String)

        ' Message and exception text go on separate lines, both tagged EXCEPTION where a method
        ' name would normally appear.
        MyBase.WriteLine(formatedLogEntry(msg, "EXCEPTION"))
        MyBase.WriteLine(formatedLogEntry(ex, "EXCEPTION"))
        MyBase.Flush()

    End Sub

    Public Sub Housekeeping(ByVal LogPath As String, ByVal RetentionDays As Integer, ByVal RetentionFiles As Integer)

        ' GetFiles lists only the top level of LogPath, and every file found there is a candidate,
        ' not just log files.
        Dim Files = My.Computer.FileSystem.GetFiles(LogPath)
        Dim collFileInfo As List(Of FileInfo) = (From f As String In Files Select New FileInfo(f)).ToList()

        'Max date for deleting
        Dim MaxDateToDelete As Date = DateAdd(DateInterval.Day, RetentionDays * (-1), Today)

        Dim intFiles As Integer = 0
        Dim intDeleted As Integer = 0

        ' Housekeeping logs through the locked WriteLine, so these entries land in the current log
        ' file.
        WriteLine(String.Format("Parameter for Housekeeping: {0} {1} {2} {3}", LogPath, RetentionDays, RetentionFiles, MaxDateToDelete), "Log-Housekeeping")

        ' Files are walked newest first by creation time; the newest RetentionFiles are always
        ' kept, and older ones are deleted only if also created before midnight RetentionDays ago.
        ' E.g. RetentionFiles 5, RetentionDays 30: the sixth-newest file goes only if it is over
        ' 30 days old.
        For Each LogFile In (From f As FileInfo In collFileInfo Order By f.CreationTime Descending)
            intFiles = intFiles + 1
            ' A RetentionFiles of 0 or less makes every file eligible, and a negative
            ' RetentionDays moves the cutoff into the future.
            If intFiles > RetentionFiles Then
                If LogFile.CreationTime < MaxDateToDelete Then
                    WriteLine(String.Format("Delete Logifle: {0}", LogFile.Name), "Log-Housekeeping")
                    ' A failing delete, such as on a locked file, throws out of the method and
                    ' leaves the later files untouched.
                    My.Computer.FileSystem.DeleteFile(LogFile.FullName)
                    intDeleted = intDeleted + 1
                End If
            End If
        Next

        If intDeleted = 0 Then
            WriteLine("No Logfiles deleted.", "Log-Housekeeping")
        Else
            WriteLine(String.Format("Nbr of deleted Logifles: {0}", intDeleted), "Log-Housekeeping")
        End If

    End Sub

    ''' <summary>
    ''' Date and time use the current culture's short date and long time formats.
    ''' </summary>
    Private Function formatedLogEntry(ByVal msg As String, ByVal methodInfo As String) As String
        If methodInfo = "" Then
            Return String.Format("{0} {1} {2}\{3} : {4}", System.DateTime.Now.ToShortDateString, _
                System.DateTime.Now.ToLongTimeString, _
                System.Environment.UserDomainName, _
                System.Environment.UserName, _
                msg)
        Else
            Return String.Format("{0} {1} {2}\{3} ({4}) : {5}", System.DateTime.Now.ToShortDateString, _
                System.DateTime.Now.ToLongTimeString, _
                System.Environment.UserDomainName, _
                System.Environment.UserName, _
                methodInfo, _
                msg)
        End If


    End Function

End Class
End Namespace
