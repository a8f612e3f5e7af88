' Exposes metadata for the running program through Info, building a new AssemblyInfo from the
' executing assembly on each read.
Imports System.Windows

Partial Public Class Application
    Inherits System.Windows.Application

    Friend ReadOnly Property Info() As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        <DebuggerHidden()> _
        Get
            Return New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(System.Reflection.Assembly.GetExecutingAssembly())
        End Get
    End Property

End Class
