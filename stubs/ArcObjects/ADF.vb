' Stand-in for the host GIS's API: the ADF base classes and category registrars the plug-in's
' commands, menu and toolbar derive from or call.
Namespace ESRI.ArcGIS.ADF.BaseClasses

    Public MustInherit Class BaseCommand
        Protected m_category As String
        Protected m_caption As String
        Protected m_message As String
        Protected m_toolTip As String
        Protected m_name As String
        Protected m_enabled As Boolean = True
        Protected m_bitmap As System.Drawing.Bitmap

        ''' <summary>
        ''' The body is empty and overridable here, whereas in the ArcObjects ADF OnCreate is
        ''' abstract, so each real command must override it.
        ''' </summary>
        Public Overridable Sub OnCreate(ByVal hook As Object)
        End Sub

        Public Overridable Sub OnClick()
        End Sub

        Public Overridable ReadOnly Property Enabled() As Boolean
            Get
                Return m_enabled
            End Get
        End Property

        Public Overridable ReadOnly Property Caption() As String
            Get
                Return m_caption
            End Get
        End Property

        Public Overridable ReadOnly Property Name() As String
            Get
                Return m_name
            End Get
        End Property
    End Class

    ''' <summary>A command bar: the items in the order added, a separator flag on each.</summary>
    Public MustInherit Class BaseCommandBar
        Public ReadOnly Items As New List(Of String)
        Public ReadOnly GroupStarts As New List(Of Boolean)
        Private m_group As Boolean

        Public Sub AddItem(ByVal item As String)
            Items.Add(item)
            GroupStarts.Add(m_group)
            m_group = False
        End Sub

        Public Sub BeginGroup()
            m_group = True
        End Sub

        Public MustOverride ReadOnly Property Caption() As String
        Public MustOverride ReadOnly Property Name() As String
    End Class

    Public MustInherit Class BaseMenu
        Inherits BaseCommandBar
    End Class

    Public MustInherit Class BaseToolbar
        Inherits BaseCommandBar
    End Class

End Namespace

Namespace ESRI.ArcGIS.ADF.CATIDs

    ''' <summary>Component-category registrars: they only record the keys.</summary>
    Public Class MxCommands
        Public Shared ReadOnly Keys As New List(Of String)

        Public Shared Sub Register(ByVal key As String)
            Keys.Add(key)
        End Sub

        Public Shared Sub Unregister(ByVal key As String)
            Keys.Remove(key)
        End Sub
    End Class

    Public Class MxCommandBars
        Public Shared ReadOnly Keys As New List(Of String)

        Public Shared Sub Register(ByVal key As String)
            Keys.Add(key)
        End Sub

        Public Shared Sub Unregister(ByVal key As String)
            Keys.Remove(key)
        End Sub
    End Class

End Namespace
