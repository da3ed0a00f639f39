' Holds the designer-side half of the main form: it frees the form's component container on
' disposal and declares form-wide state, namely a date string with a 90-day limit constant, a
' Spread sheet data model created with the form, and a sheet-change flag starting False.
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports System.ComponentModel
Imports System.Windows
Imports System.Security.Permissions
Imports Microsoft.VisualBasic.FileIO
Imports System.IO.Path
Imports System.Runtime.CompilerServices

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    'フォームがコンポーネントの一覧をクリーンアップするために dispose をオーバーライドします。
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' Managed components are released only on an explicit dispose, and only if the
            ' designer created a container.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            ' Placed in Finally so the base form's cleanup runs even if disposing the components
            ' throws.
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Windows フォーム デザイナーで必要です。
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' アプリケーション日付
    ''' </summary>
    Const MX_DATE As Integer = 90       '公開が90日で使用不可

    ''' <summary>
    ''' Kept as a year/month/day string, so any date arithmetic with MX_DATE needs it parsed first.
    ''' </summary>
    Const APP_DATE As String = "2023/6/1"        '公開用
    'お試し版はAPP_MODEを"(試用版)"にして他はブランクにする
    'リカバー版はAPP_MODEにリカバー時間を入れる

    Public dataModel As New DefaultSheetDataModel()

    '更新履歴
    'Ver1.0.0.0(20220402) 公開
    'Ver1.1.0.0(20220623) 操作性改善
    'Ver1.2.0.1(20220913) 現在使用できる箇所に使用している
    'Ver1.3.0.?(20230215) 3次元公開

    Dim FlagSheetChange As Boolean = False

    ''' <summary>
    ''' InitializeComponent must run before any control on the form is touched.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
