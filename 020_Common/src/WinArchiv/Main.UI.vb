' Declares, for the partial Main window, tree-view items and text blocks as Friend WithEvents
' fields, which code in the assembly can reach and which Handles clauses in any part of the class
' can use. The Option lines make string comparison binary, forbid implicit narrowing and late
' binding, and switch off inference of local types.
Option Compare Binary
Option Explicit On
Option Strict On
Option Infer Off

Imports WinArchivData
Imports System.Net.Mail
Imports Telerik.Windows.Controls
Imports MsgReader
Imports System.Windows
Imports System.Windows.Controls
Imports ET = Telerik.Windows.Controls.RadTreeView
Imports Common.VB.Extensions
Imports Common.VB
Imports Common.VB.Interfaces
Imports Common.VB.Data
Imports Common.VB.Classes
Imports Microsoft.Office.Interop.Outlook
Imports System.Dynamic
Imports Common.VB.Classes.Reporting

Namespace WinArchiv
Partial Public Class Main
    Inherits Window

#Region "Fields"

    ''' <summary>
    ''' Each tree item is declared next to a text block with a matching suffix. Because the fields
    ''' are WithEvents, assigning a new object to one moves any Handles-clause handlers from the old
    ''' object to the new one.
    ''' </summary>
    Friend WithEvents radtreitmBilder As RadTreeViewItem
    Friend WithEvents txbMasterBilder As TextBlock
    Friend WithEvents radtreitmMail As RadTreeViewItem
    Friend WithEvents txbMasterMails As TextBlock
    Friend WithEvents radtreitmBriefe As RadTreeViewItem
    Friend WithEvents txbMasterBriefe As TextBlock
    Friend WithEvents radtreitmBautagebücher As RadTreeViewItem
    Friend WithEvents txbMasterBautagebücher As TextBlock
    Friend WithEvents radtreitmBesuche As RadTreeViewItem
    Friend WithEvents txbMasterBesuche As TextBlock
    Friend WithEvents radtreitmCAD As RadTreeViewItem
    Friend WithEvents txbMasterCAD As TextBlock
    Friend WithEvents radtreitmDokuApp As RadTreeViewItem
    Friend WithEvents txbMasterDokuApp As TextBlock
    ''' <summary>
    ''' Unlike the tree items above, this one has no paired text block field.
    ''' </summary>
    Friend WithEvents radtreitmVerlauf As RadTreeViewItem

#End Region ' Fields

#Region "Constructors"

#End Region ' Constructors

#Region "Properties"

#End Region ' Properties

#Region "Methods"

#Region "Navigation Bereich"

#Region "Kunden"

#End Region

#Region "Reparaturen"


#End Region

#Region "Projekt"
#End Region

#End Region 'Nav

#Region "Workspace Bereich"

#Region "Kunden"

#End Region 'Workspace

#Region "Projekte"

#End Region 'Workspace

#Region "Reparaturen"

#End Region 'Workspace

#End Region

#Region "Detail Bereich"

#Region "Notizen"
#End Region

#End Region

#End Region ' Methods

End Class
End Namespace
