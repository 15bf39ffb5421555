Imports System.Security.Permissions
Imports VB = Microsoft.VisualBasic
Imports ns_DirectXClassess
Imports System.Threading
Imports System.math
Imports Microsoft.DirectX
Imports Microsoft.DirectX.DirectDraw
Imports Microsoft.DirectX.Direct3D

#Const Debug_ = 1

Partial Public Class frm_Main
    Inherits System.Windows.Forms.Form

#Region " Movie Variables "
    Dim Speed As Integer
#End Region

End Class 'Class frm_Main
