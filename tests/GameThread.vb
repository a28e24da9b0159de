Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The game's forms are default instances, one set per thread, so every test body runs on one thread
''' that starts the game once, as the menu's Load does, with the placeholder art of the test output.
''' </summary>
Friend Module GameThread
    Private ReadOnly Work As New BlockingCollection(Of Action)
    Private ReadOnly Worker As Thread = StartWorker()
    Private _started As Boolean

    Public ReadOnly Property Game As GentrieveGame
        Get
            Return Gentrieve.My.MyProject.Forms.GentrieveGame
        End Get
    End Property

    Public ReadOnly Property SaveRoot As String = Path.Combine(Path.GetTempPath(), "gentrieve-tests-" & Process.GetCurrentProcess().Id)

    Private Function StartWorker() As Thread
        Dim t As New Thread(Sub()
                                For Each item In Work.GetConsumingEnumerable()
                                    item()
                                Next
                            End Sub)
        t.IsBackground = True
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>Runs body on the game thread and rethrows what it throws.</summary>
    Public Sub Run(body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            Work.Add(Sub()
                         Try
                             If Not _started Then
                                 Game.InitializeGentrieve()
                                 Globals.LoadImages(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Graphics"))
                                 Game.GameSaver.saveDir = SaveRoot & Path.DirectorySeparatorChar
                                 _started = True
                             End If
                             body()
                         Catch ex As Exception
                             failure = ex
                         Finally
                             done.Set()
                         End Try
                     End Sub)
            done.Wait()
        End Using
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Closes the next message box the code shows and returns its title; Nothing if none was shown.
    ''' </summary>
    Public Function AnswerMessageBox(action As Action, Optional answer As DialogResult = DialogResult.OK) As String
        Dim title As String = Nothing
        Dim closer As New Timers.Timer(100)
        Dim owner As Control = Game
        AddHandler closer.Elapsed, Sub()
                                       owner.BeginInvoke(Sub()
                                                             For Each f As Form In Application.OpenForms
                                                                 If f.GetType().Name.Contains("MessageBox") Then
                                                                     title = f.Text
                                                                     f.DialogResult = answer
                                                                     f.Close()
                                                                 End If
                                                             Next
                                                         End Sub)
                                   End Sub
        closer.Start()
        Try
            action()
        Finally
            closer.Stop()
        End Try
        Return title
    End Function
End Module
