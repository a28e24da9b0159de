Imports System.Collections.Concurrent
Imports System.Threading
Imports System.Windows.Forms

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The game reads its art beside the running executable, which here is the test host: the art of the
''' test output is copied there for the run, and removed with the saved games when the run ends.
''' </summary>
Public Class ArtBesideHost
    Implements IDisposable
    Private ReadOnly Placed As New List(Of String)

    Public Sub New()
        Dim hostDir As String = Path.GetDirectoryName(Application.ExecutablePath)
        For Each name In {"Graphics", "Help1.png", "Help2.png", "Help3.png"}
            Dim source As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, name)
            Dim target As String = Path.Combine(hostDir, name)
            If File.Exists(target) OrElse Directory.Exists(target) Then Continue For
            If File.Exists(source) Then
                File.Copy(source, target)
            Else
                Directory.CreateDirectory(target)
                For Each f In Directory.GetFiles(source)
                    File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
                Next
            End If
            Placed.Add(target)
        Next
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        For Each target In Placed
            If Directory.Exists(target) Then Directory.Delete(target, True) Else File.Delete(target)
        Next
        If Directory.Exists(SaveRoot) Then Directory.Delete(SaveRoot, True)
    End Sub
End Class

<CollectionDefinition("Game")>
Public Class GameCollection
    Implements ICollectionFixture(Of ArtBesideHost)
End Class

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

    Public Sub LoadArt()
        Globals.LoadImages("Graphics")
    End Sub

    ''' <summary>Runs body on the game thread and rethrows what it throws.</summary>
    Public Sub Run(body As Action)
        Dim failure As Exception = Nothing
        Using done As New ManualResetEventSlim()
            Work.Add(Sub()
                         Try
                             If Not _started Then
                                 Game.InitializeGentrieve()
                                 LoadArt()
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

Friend Module Worlds
    ''' <summary>A new game as BeginNewGame starts it, without entering the game loop.</summary>
    Public Function StartWorld(name As String, ParamArray items() As ITEM_TYPE) As GTActor
        Game.ResetGame()
        Dim world As GTWorld = GTWorld.GenerateWorld(name, New List(Of ITEM_TYPE)(items), 1, False, ITEM_TYPE.NONE)
        Game.LoadedWorld = world
        Game.LoadedSector = world.AllSectors(0)
        Game.PlayerActor.Name = name
        Game.UpdateInfoPanel(Game.PlayerActor)
        Game.UpdateCamera()
        Return Game.PlayerActor
    End Function

    Public ReadOnly Property Message As GTMessage
        Get
            Return Gentrieve.My.MyProject.Forms.GTMessage
        End Get
    End Property

    ''' <summary>Runs the player's controls for one frame with the key pressed.</summary>
    Public Sub PressKey(key As Integer)
        Game.KeyPressed(key) = 1
        Game.PlayerActor.processControls()
        Game.KeyPressed(key) = 0
    End Sub

    Public Function NoTiles() As List(Of GTTile)
        Return New List(Of GTTile)
    End Function
End Module
