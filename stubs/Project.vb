' Stand-in for the host program's project registries (namespace Foxtable): forms by name,
' global functions called by name, and the project's variables.
Imports System.Reflection

Namespace Foxtable

    ''' <summary>Items found by their name, ignoring case.</summary>
    Public Class NamedCollection(Of T)
        Implements IEnumerable(Of T)
        Protected ReadOnly Items As New Dictionary(Of String, T)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly _kind As String
        Private ReadOnly _name As Func(Of T, String)

        Public Sub New(kind As String, name As Func(Of T, String))
            _kind = kind
            _name = name
        End Sub

        Default Public Overridable ReadOnly Property Item(name As String) As T
            Get
                Dim found As T = Nothing
                If Items.TryGetValue(name, found) Then Return found
                Throw New ArgumentException("No " & _kind & " named " & name)
            End Get
        End Property

        Public Overridable Function Contains(name As String) As Boolean
            Return Items.ContainsKey(name)
        End Function

        Public Sub Add(item As T)
            Items(_name(item)) = item
        End Sub

        ''' <summary>Adds the item under another name too.</summary>
        Public Sub Add(name As String, item As T)
            Items(name) = item
        End Sub

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return Items.Values.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class FormCollection
        Inherits NamedCollection(Of WinForm.Form)
        Public Sub New()
            MyBase.New("form", Function(f) f.Name)
        End Sub
    End Class

    ''' <summary>The project's global functions: each takes its arguments as one Args() array.</summary>
    Public Class FunctionCollection
        Private ReadOnly _items As New Dictionary(Of String, MethodInfo)(StringComparer.OrdinalIgnoreCase)

        ''' <summary>Registers every function of a module that takes an Args() array.</summary>
        Public Sub Register(moduleType As Type)
            For Each method In moduleType.GetMethods(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Static)
                Dim parameters = method.GetParameters()
                If parameters.Length = 1 AndAlso parameters(0).ParameterType Is GetType(Object()) Then _items(method.Name) = method
            Next
        End Sub

        Public Function Contains(name As String) As Boolean
            Return _items.ContainsKey(name)
        End Function

        Public Function Execute(name As String, ParamArray args() As Object) As Object
            Dim method As MethodInfo = Nothing
            If Not _items.TryGetValue(name, method) Then Throw New ArgumentException("No function named " & name)
            Try
                Return method.Invoke(Nothing, New Object() {args})
            Catch ex As TargetInvocationException
                Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
                Throw
            End Try
        End Function
    End Class

    ''' <summary>The project's variables, kept for the session.</summary>
    Public Class VarCollection
        Private ReadOnly _items As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Default Public Property Item(name As String) As Object
            Get
                Dim value As Object = Nothing
                _items.TryGetValue(name, value)
                Return value
            End Get
            Set(value As Object)
                _items(name) = value
            End Set
        End Property

        Public Property Var(name As String) As Object
            Get
                Return Item(name)
            End Get
            Set(value As Object)
                Item(name) = value
            End Set
        End Property

        Public Sub Add(name As String, type As Type, value As Object)
            _items(name) = value
        End Sub

        Public Function Contains(name As String) As Boolean
            Return _items.ContainsKey(name)
        End Function
    End Class

End Namespace
