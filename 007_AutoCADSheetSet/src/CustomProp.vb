' Loads and saves the custom properties held under a sheet-set XML node. FromNode turns each
' AcSmCustomPropertyValue child of the node's AcSmCustomPropertyBag into a CustomProp and sorts it
' into a visible or hidden dictionary by its Flags value. Each CustomProp keeps its own XML node,
' so SetCustomData later writes the edited name and value back into that node in place.
Imports System.Xml

Public Class CustomProp

    ''' <summary>
    ''' Keys are propname values, so two entries with the same name cannot both be kept; the second
    ''' one's Add fails and is reported instead of stored.
    ''' </summary>
    Friend Shared Function FromNode(ByVal node As Xml.XmlNode, Optional ByRef hiddenProperties As Dictionary(Of String, CustomProp) = Nothing) As Dictionary(Of String, CustomProp)
        Dim props As New Dictionary(Of String, CustomProp)

        ' The ByRef dictionary is replaced before the bag is even looked up, so a caller that
        ' passes one always gets a fresh, possibly empty, dictionary back.
        hiddenProperties = New Dictionary(Of String, CustomProp)

        Dim errors As String = ""
        Dim custombagnode As XmlNode = node.SelectSingleNode("AcSmCustomPropertyBag")
        If custombagnode IsNot Nothing Then
            Dim nodes As XmlNodeList = custombagnode.SelectNodes("AcSmCustomPropertyValue")
            For Each propnode As XmlNode In nodes
                Dim prop As New CustomProp(propnode)
                Try
                    ' Only the exact text "1" marks a property hidden; any other value, including
                    ' no Flags node at all (Nothing), sends it to the visible dictionary.
                    If prop.Flags = "1" Then
                        hiddenProperties.Add(prop.propName, prop)
                    Else
                        props.Add(prop.propName, prop)
                    End If
                Catch ex As Exception
                    ' Add errors are gathered so the remaining properties still load, and all of
                    ' them are reported together in one message box after the loop.
                    errors = errors + vbCrLf + ex.Message
                End Try
            Next
            If errors <> "" Then
                MessageBox.Show("Error in AcSmCustomPropertyBag:" + vbCrLf + "-------------" + vbCrLf + errors, SheetSet.restapistr)
            End If
        End If

        Return props
    End Function

    Public mNode As XmlNode
    Public propName As String
    Public propValue As String
    Private dataFlags As String
    Public ReadOnly Property Flags As String
        Get
            Return dataFlags
        End Get
    End Property


    ''' <summary>
    ''' Requires a propname attribute on the node; Flags and Value stay Nothing when their AcSmProp
    ''' children are absent.
    ''' </summary>
    Friend Sub New(ByVal node As XmlNode)
        Me.mNode = node
        Me.propName = node.Attributes("propname").Value

        Dim nodes As XmlNodeList = Me.mNode.SelectNodes("AcSmProp")
        For Each dpnode As XmlNode In nodes
            If dpnode.Attributes("propname").Value = "Flags" Then
                Me.dataFlags = dpnode.InnerText
            ElseIf dpnode.Attributes("propname").Value = "Value" Then
                Me.propValue = dpnode.InnerText
            End If
        Next


    End Sub

    Friend Sub SetCustomData()
        Me.mNode.Attributes("propname").Value = Me.propName

        Dim nodes As XmlNodeList = Me.mNode.SelectNodes("AcSmProp")
        Dim valueitem As XmlNode = Nothing
        Dim flagsitem As XmlNode = Nothing

        For Each dpnode As XmlNode In nodes

            If dpnode.Attributes("propname").Value = "Flags" Then
                flagsitem = dpnode
            ElseIf dpnode.Attributes("propname").Value = "Value" Then
                dpnode.InnerText = Me.propValue
                valueitem = dpnode
            End If

        Next
        ' If only a Flags node exists, a Value node is made by cloning it so it keeps the same
        ' element shape, then placed right after Flags; with neither node present, nothing is
        ' added and the value is not saved.
        If valueitem Is Nothing And flagsitem IsNot Nothing Then
            valueitem = flagsitem.Clone
            valueitem.Attributes("propname").Value = "Value"
            valueitem.Attributes("vt").Value = "8"
            valueitem.InnerText = Me.propValue
            Me.mNode.InsertAfter(valueitem, flagsitem)
        End If
    End Sub

End Class
