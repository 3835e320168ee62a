' Declares the designer-generated part of a Windows form, holding a design section reference, an
' initialization flag, two public flags and a tunnel instance reference.
Imports System.Drawing.Drawing2D
Imports VALRANO.DEEPEX_Section
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Plots
Imports VALRANO.MOD_Tunnels
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    Private DSref As MOD_DesignSectionClass.DesignSection

    Private HasInitialized As Boolean

    Public GetVals As Boolean
    Public returnTunnelInstanceModel As Boolean
    ''' <summary>
    ''' Friend access lets code elsewhere in the same assembly read or replace this reference
    ''' directly.
    ''' </summary>
    Friend tunnelinstanceref As MOD_Tunnels.TunnelInstance

End Class
