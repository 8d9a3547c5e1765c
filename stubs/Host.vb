' A plain stand-in for AutoCAD and Civil 3D, which can't be had here: what LABELAPP calls (see README.md).

Module Host
    Sub Main(args As String())
        HostApplicationServices.WorkingDatabase = New Database(IO.File.ReadAllLines(args(1)))
        Dim plugIn As Assembly = Assembly.LoadFrom(args(0))
        Dim extension As IExtensionApplication = Activator.CreateInstance(plugIn.GetCustomAttribute(Of ExtensionApplicationAttribute).Type)
        extension.Initialize()
        Dim commandClass As Type = plugIn.GetCustomAttribute(Of CommandClassAttribute).Type
        Do
            Console.Write("Command: ")
            Dim line As String = Console.ReadLine()?.ToUpper()
            If line Is Nothing Then Exit Do
            If Application.Variables.ContainsKey(line) Then Console.WriteLine(Application.Variables(line))
            For Each method As MethodInfo In commandClass.GetMethods()
                If method.GetCustomAttribute(Of CommandMethodAttribute)?.GlobalName = line Then method.Invoke(Activator.CreateInstance(commandClass), Nothing)
            Next
        Loop
        extension.Terminate()
    End Sub
End Module

Namespace Autodesk.AutoCAD.Runtime
    Public Class CommandClassAttribute
        Inherits Attribute
        Public ReadOnly Type As System.Type
        Public Sub New(type As System.Type)
            Me.Type = type
        End Sub
    End Class

    Public Class ExtensionApplicationAttribute
        Inherits Attribute
        Public ReadOnly Type As System.Type
        Public Sub New(type As System.Type)
            Me.Type = type
        End Sub
    End Class

    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    Public Enum CommandFlags
        Session
    End Enum

    Public Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly GlobalName As String
        ''' <summary>
        ''' The flags argument is dropped here, whereas AutoCAD's CommandMethodAttribute keeps it in
        ''' its Flags property.
        ''' </summary>
        Public Sub New(globalName As String, flags As CommandFlags)
            Me.GlobalName = globalName
        End Sub
    End Class
End Namespace

Namespace Autodesk.AutoCAD.ApplicationServices
    Public Class Application
        Friend Shared ReadOnly Variables As New Dictionary(Of String, Object) From {{"FILEDIA", 1}, {"OSMODE", 4133}}
        Public Shared ReadOnly DocumentManager As Object = New With {.MdiActiveDocument = New With {.Editor = New Autodesk.AutoCAD.EditorInput.Editor}}
        Public Shared ReadOnly AcadApplication As Object = New Application
        Public Shared Function GetSystemVariable(name As String) As Object
            Return Variables(name)
        End Function
        Public Shared Sub SetSystemVariable(name As String, value As Object)
            Variables(name) = value
        End Sub
        Public Function GetInterfaceObject(progId As String) As Object
            Return CreateObject(progId)
        End Function
        Public Shared Function ShowModalDialog(form As System.Windows.Forms.Form) As System.Windows.Forms.DialogResult
            Return form.ShowDialog()
        End Function
    End Class
End Namespace

Namespace Autodesk.AutoCAD.Geometry
    Public Structure Point3d
        Public X, Y, Z As Double
    End Structure
End Namespace

Namespace Autodesk.AutoCAD.DatabaseServices
    Public Enum OpenMode
        ForRead
    End Enum

    Public Class DBObject
        Public Handle As String
    End Class

    Public Class Transaction
        Implements IDisposable
        ''' <summary>
        ''' This stub hands back its argument unchanged, whereas AutoCAD's GetObject opens the
        ''' object that an ObjectId names.
        ''' </summary>
        Public Function GetObject(id As DBObject, mode As OpenMode) As DBObject
            Return id
        End Function
        ''' <summary>
        ''' This stub's Dispose does nothing, whereas disposing an AutoCAD transaction that was
        ''' never committed aborts it.
        ''' </summary>
        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class HostApplicationServices
        Public Shared WorkingDatabase As Database
    End Class

    Public Class Database
        Public ReadOnly TransactionManager As Object = New With {.StartTransaction = New Transaction}
        Friend ReadOnly Objects As New Dictionary(Of String, DBObject)
        Friend ReadOnly CivilDocument As New Autodesk.AECC.Interop.UiLand.IAeccDocument
        Public Sub New(lines As String())
            For Each line As String In lines
                Dim p As String() = line.Split(" "c)
                If p(0) = "Alignment" Then Objects(p(1)) = New Alignment With {.Handle = p(1)}
                If p(0) = "PointEntity" Then Objects(p(1)) = New PointEntity With {.Handle = p(1), .Location = New Point3d With {.X = Val(p(2)), .Y = Val(p(3)), .Z = Val(p(4))}}
                If p(0) = "StationOffsetLabelStyle" Then CivilDocument.StationOffsetLabelStyles.Add(line.Substring(p(0).Length + 1))
            Next
        End Sub
    End Class
End Namespace

Namespace Autodesk.Civil.Land.DatabaseServices
    Public Class Alignment
        Inherits DBObject
    End Class

    Public Class PointEntity
        Inherits DBObject
        Public Location As Point3d
    End Class
End Namespace

Namespace Autodesk.AutoCAD.EditorInput
    Public Enum PromptStatus
        None
        OK
    End Enum

    Public Class PromptEntityOptions
        Public Message, RejectMessage As String
        Public AllowNone, AllowObjectOnLockedLayer As Boolean
        Friend AllowedClass As Type
        Public Sub New(message As String)
            Me.Message = message
        End Sub
        Public Sub SetRejectMessage(message As String)
            RejectMessage = message
        End Sub
        ''' <summary>
        ''' This stub keeps only the last class added and ignores exactMatch, whereas AutoCAD
        ''' collects every allowed class and honours exactMatch.
        ''' </summary>
        Public Sub AddAllowedClass(type As Type, exactMatch As Boolean)
            AllowedClass = type
        End Sub
    End Class

    Public Class PromptEntityResult
        Public Status As PromptStatus
        Public ObjectId As DBObject
        Public PickedPoint As Point3d
    End Class

    Public Class Editor
        Public Function GetEntity(options As PromptEntityOptions) As PromptEntityResult
            Console.Write(options.Message)
            Dim p As String() = (Console.ReadLine() & "").Split(" "c)
            Dim picked As DBObject
            If p(0) = "" Then Return New PromptEntityResult
            If HostApplicationServices.WorkingDatabase.Objects.TryGetValue(p(0), picked) AndAlso picked.GetType() Is options.AllowedClass Then
                Return New PromptEntityResult With {.Status = PromptStatus.OK, .ObjectId = picked, .PickedPoint = New Point3d With {.X = Val(p(1)), .Y = Val(p(2)), .Z = Val(p(3))}}
            End If
            Console.Write(options.RejectMessage)
            Return GetEntity(options)
        End Function
    End Class
End Namespace

Namespace Autodesk.AECC.Interop.UiLand
    <System.Runtime.InteropServices.ProgId("AeccXUiLand.AeccApplication.13.3")>
    Public Class AeccApplication
        Public ReadOnly ActiveDocument As IAeccDocument = HostApplicationServices.WorkingDatabase.CivilDocument
    End Class

    Public Class IAeccDocument
        Public ReadOnly Settings As Object = New With {.AlignmentCommandsSettings = New With {.AddAlignOffXYLblSettings = New With {.StyleSettings = New With {.StationOffsetLabelStyle = New With {.Value = ""}}}}}
        Public ReadOnly StationOffsetLabelStyles As New List(Of String)
        Public Sub SendCommand(text As String)
            ' This stub only prints the text, with carriage returns turned into line feeds,
            ' whereas Civil 3D runs it as command input.
            Console.Write(text.Replace(vbCr, vbLf))
        End Sub
    End Class
End Namespace
