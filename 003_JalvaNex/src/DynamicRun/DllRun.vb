Imports System.Reflection

Namespace DynamicRun

''' <summary>
''' DLL のクラスを実行時に生成し、そのプロパティとメソッドを名前で呼ぶ。
''' </summary>
Public Class DllRun

    Private _Instance As Object

    Public Sub CreateInstance(ByVal pDllPath As String, ByVal pClassName As String)
        Dim _Assembly As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(pDllPath)
        ' Passing True makes GetType throw on an unknown class name instead of returning Nothing.
        ' The class needs a public parameterless constructor.
        Me._Instance = Activator.CreateInstance(_Assembly.GetType(pClassName, True))
    End Sub

    ''' <summary>
    ''' For SetProperty, pParam holds any index arguments followed by the value to assign.
    ''' </summary>
    Public Sub SetProperty(ByVal pName As String, ByVal pParam As Object())
        Me.Invoke(pName, BindingFlags.SetProperty, pParam)
    End Sub

    Public Function GetProperty(ByVal pName As String) As Object
        Return Me.Invoke(pName, BindingFlags.GetProperty, Nothing)
    End Function

    Public Function GoMethod(ByVal pName As String, ByVal pParam As Object()) As Object
        Return Me.Invoke(pName, BindingFlags.InvokeMethod, pParam)
    End Function

    Private Function Invoke(ByVal pName As String, ByVal pFlags As BindingFlags, ByVal pParam As Object()) As Object
        ' Only public instance members are found, because those flags are added to every call.
        ' CreateInstance must run first, or _Instance is Nothing.
        Return Me._Instance.GetType.InvokeMember(pName, pFlags Or BindingFlags.Public Or BindingFlags.Instance, Nothing, Me._Instance, pParam)
    End Function

End Class

End Namespace
