' Builds the HTML for one tree menu node's icon and its expand marker, then may wrap it in a
' rollover SPAN. It picks between the node's own Image or ExpandedImage and generic sys/ pictures.
' The choice depends on expansion, selection, child count and the m_showExpander and m_imageFirst
' flags. It reads fields filled elsewhere (gifpath, sizes, _TbAlign, _MenuID) and writes m_nodeId,
' m_upTree and m_upTree1, so code that reads those fields later sees the values from the most
' recent node built.
Imports System.Reflection.Emit
Imports System.Math
Imports Microsoft.VisualBasic
Imports CalveTra
Imports System.Web.UI
Imports System.ComponentModel.Design
Imports System.Resources
Imports System.ComponentModel.Design.Serialization
Imports System.Drawing
Imports System.Windows.Forms.Design
Imports Xheo.Licensing



Partial Public Class MELDENORTreeMenu
	Inherits System.Web.UI.WebControls.WebControl

	' Set by Page_Init from the control's settings; m_nodeId, m_upTree and m_upTree1 by BuildNodeImage.
	Private gifpath, m_nodeId, m_upTree, m_upTree1 As String
	''' <summary>
	''' m_imageWidth and m_imageHeight size only the node's own pictures, while imgHeight is the
	''' height of the one-pixel-wide sys/t.gif and sys/to.gif spacers drawn when there is no
	''' expander.
	''' </summary>
	Private m_imageWidth, m_imageHeight, imgHeight As Integer
	''' <summary>
	''' m_showExpander decides whether a marker IMG with the "pm" ID suffix is written at all, and
	''' m_imageFirst whether the node picture comes before that marker or after it.
	''' </summary>
	Private m_showExpander, m_imageFirst As Boolean

#Region "BuildNodeImage"

	''' <summary>
	''' Appends the icon and marker markup for one node to rtxt, then may wrap everything in rtxt in
	''' a rollover SPAN. Among the parameters, only rtxt is assigned here. It also sets m_nodeId
	''' and, with _RightEdge, m_upTree and m_upTree1.
	''' </summary>
	Private Sub BuildNodeImage(ByRef node As MELDENORNode, ByRef rtxt As String, ByRef altText As String, ByRef selKey As String)
		' exKey and trueKey stay Nothing when the node has no OverImage, and VB concatenates
		' Nothing as an empty string, so the key1 attribute is then simply left out of the tags.
		Dim exKey As String
		Dim trueKey As String
		Dim fimage As String
		' Captured for the rollover SPAN at the end, which passes the bare key rather than the
		' prefixed m_nodeId.
		Dim key As String = node.Key

		' Len of a Nothing string is 0, so a missing OverImage counts the same as an empty one.
		If Len(node.OverImage) <> 0 Then
			trueKey = " key1=""true"""
			exKey = " key1=""ex"""
		End If

		' With _ShowImages on, leaf markers use the "_tr" variants, for example sys/fo_tr.gif or
		' sys/f_tr.gif.
		If _ShowImages Then
			fimage = "_tr"
		Else
			fimage = ""
		End If

		' Without _RightEdge these fields keep whatever value they already held.
		If _RightEdge Then
			' m_upTree is written onto the marker IMG and m_upTree1 onto the node picture, as bare
			' attribute words.
			If _UpdateTree Then
				m_upTree = "uptree"
				m_upTree1 = "uptree1"
			Else
				m_upTree = ""
				m_upTree1 = ""
			End If
		End If

		' Element IDs are _MenuID plus the key, with "i" added for the node image and "pm" for the
		' marker. For example, _MenuID "t1" and key "n5" give t1n5i and t1n5pm.
		m_nodeId = node.Key
		m_nodeId = _MenuID & m_nodeId

		' Custom images are used only when the node has an Image and _ShowImages is on. Otherwise
		' generic sys/ icons are drawn. And evaluates both operands.
		If Len(node.Image) <> 0 And _ShowImages Then
			' Expanded branch, which shows ExpandedImage when the node has one.
			If node.Expanded Then
				If Len(node.ExpandedImage) <> 0 Then
					If m_showExpander Then
						' Any nonzero child count gets the minus marker sys/mi.gif, and a
						' childless node gets the open-folder marker sys/fo.
						If node.Children <> 0 Then
							If m_imageFirst Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & trueKey & "><IMG SRC=""" & gifpath & "sys/mi.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/mi.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & "><IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & trueKey & ">"
							End If
						Else
							If m_imageFirst Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & trueKey & "><IMG SRC=""" & gifpath & "sys/fo" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" >"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/fo" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" ><IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & trueKey & ">"
							End If
						End If
					Else
						' With no expander only the picture is written, so no element with the
						' "pm" ID exists for this node.
						rtxt = rtxt & "<IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & trueKey & ">"
					End If
				Else
					' Without an ExpandedImage an expanded node falls back to Image with the plus
					' marker sys/pl.gif. It writes key1="true" literally, even when trueKey is
					' empty because there is no OverImage.
					If m_showExpander Then
						If m_imageFirst Then
							rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " key1=""true""><IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
						Else
							rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & "><IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " key1=""true"">"
						End If
					Else
						rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " key1=""true"">"
					End If
				End If
			Else
				' A selected leaf shows its
				' ExpandedImage with the open-folder marker even when it is not expanded.
				If selKey = node.Key Then
					' A selected collapsed parent looks like an unselected one: Image plus
					' sys/pl.gif, tagged with exKey.
					If node.Children > 0 Then
						If m_showExpander Then
							If m_imageFirst Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & exKey & "><IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & "><IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & exKey & ">"
							End If
						Else
							rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & exKey & ">"
						End If
					Else
						If m_showExpander Then
							If m_imageFirst Then
								' ExpandedImage is not checked in this branch, so if it is empty
								' the SRC is gifpath alone.
								rtxt = rtxt & "<IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0""  " & exKey & "><IMG SRC=""" & gifpath & "sys/fo" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" >"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/fo" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" ><IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0""  " & exKey & ">"
							End If
						Else
							rtxt = rtxt & "<IMG SRC=""" & gifpath & node.ExpandedImage & """ name=""eximage"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0""  " & exKey & ">"
						End If
					End If
				Else
					' Unselected collapsed nodes get the plus marker when they have children and
					' the closed-folder sys/f marker otherwise, always paired with Image.
					If m_showExpander Then
						If node.Children > 0 Then
							If m_imageFirst Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & exKey & "><IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & "><IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & exKey & ">"
							End If
						Else
							If m_imageFirst Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0""  " & exKey & "><IMG SRC=""" & gifpath & "sys/f" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" >"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/f" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" ><IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0""  " & exKey & ">"
							End If
						End If
					Else
						' No expander, so only the node picture is written, carrying m_upTree1 and
						' exKey.
						rtxt = rtxt & "<IMG SRC=""" & gifpath & node.Image & """ name=""image"" ID=""" & m_nodeId & "i"" " & _TbAlign & " " & altText & " WIDTH=""" & m_imageWidth & """ HEIGHT=""" & m_imageHeight & """ BORDER=""0"" " & m_upTree1 & " " & exKey & ">"
					End If
				End If
			End If
		Else
			' InStr returns 0 when "~img" is absent, so generic icons are drawn only for text that
			' does not contain it. Text that does contain it goes to the clearing step further
			' down.
			If InStr(node.Text, "~img") < 1 Then
				If node.Expanded Then
					If m_showExpander Then
						If node.Children <> 0 Then
							' Generic icons carry no node picture, so only the marker has an ID.
							rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/mi.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
						Else
							rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/fo" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" >"
						End If
					Else
						' The spacer has no ID, so nothing for this node can be found by the "i"
						' or "pm" suffix.
						rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/to.gif"" " & _TbAlign & " " & altText & " WIDTH=""1"" HEIGHT=""" & CStr(imgHeight) & """  BORDER=""0"" " & exKey & ">"
					End If
				Else
					' Collapsed generic node: selection only changes the leaf marker, from sys/f
					' to the open sys/fo, or the spacer from sys/t to sys/to.
					If selKey = node.Key Then
						If node.Children > 0 Then
							If m_showExpander Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/t.gif"" " & _TbAlign & " " & altText & " WIDTH=""1"" HEIGHT=""" & CStr(imgHeight) & """  BORDER=""0"" " & exKey & ">"
							End If
						Else
							If m_showExpander Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/fo" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" >"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/to.gif"" " & _TbAlign & " " & altText & " WIDTH=""1"" HEIGHT=""" & CStr(imgHeight) & """  BORDER=""0"" " & exKey & ">"
							End If
						End If
					Else
						If m_showExpander Then
							If node.Children > 0 Then
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/pl.gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" " & m_upTree & ">"
							Else
								rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/f" & fimage & ".gif"" ID=""" & m_nodeId & "pm"" " & _TbAlign & " " & altText & " BORDER=""0"" >"
							End If
						Else
							rtxt = rtxt & "<IMG SRC=""" & gifpath & "sys/t.gif"" " & _TbAlign & " " & altText & " WIDTH=""1"" HEIGHT=""" & CStr(imgHeight) & """  BORDER=""0"" " & exKey & ">"
						End If
					End If
				End If
			Else
				' Because rtxt is ByRef, this clears everything the caller had already put into
				' it, not just this node's icons.
				rtxt = ""
			End If
		End If

		' The rollover wrap needs a node OverImage, _ShowImages on and _UpdateTree. Because it runs
		' after the markup is built, the SPAN encloses the whole of rtxt, including caller text.
		' If rtxt was cleared above, the SPAN can be empty.
		If Len(node.OverImage) <> 0 And _ShowImages Then
			' The rollover handlers are the client functions named _MenuID plus "US" (show) and
			' "UR" (restore).
			If _UpdateTree Then
				If node.Expanded Then
					If node.Children <> 0 Then
						' With _RightEdge, UR receives both the plain and the expanded
						' image. Without it, only the image to restore is passed, which is
						' ExpandedImage for an open parent and Image otherwise.
						If _RightEdge Then
							' Example: _MenuID "t1", key "n5", OverImage "o.gif", Image "a.gif"
							' and ExpandedImage "b.gif" give OnMouseOver="t1US('n5i','o.gif')" and
							' OnMouseOut="t1UR('n5i','a.gif','b.gif')". The IMG itself has the ID
							' t1n5i.
							rtxt = "<SPAN OnMouseOver=""" & _MenuID & "US('" & key & "i','" & node.OverImage & "')"" OnMouseOut=""" & _MenuID & "UR('" & key & "i','" & node.Image & "','" & node.ExpandedImage & "')"" >" & rtxt & "</SPAN>"
						Else
							rtxt = "<SPAN OnMouseOver=""" & _MenuID & "US('" & key & "i','" & node.OverImage & "')"" OnMouseOut=""" & _MenuID & "UR('" & key & "i','" & node.ExpandedImage & "')"" >" & rtxt & "</SPAN>"
						End If
					Else
						' An expanded node with no children gets no SPAN, so it has no rollover.
						rtxt = rtxt
					End If
				Else
					' For collapsed nodes, UR without _RightEdge restores Image. This holds even
					' for a selected leaf whose tag shows ExpandedImage.
					If _RightEdge Then
						rtxt = "<SPAN OnMouseOver=""" & _MenuID & "US('" & key & "i','" & node.OverImage & "')"" OnMouseOut=""" & _MenuID & "UR('" & key & "i','" & node.Image & "','" & node.ExpandedImage & "')"" >" & rtxt & "</SPAN>"
					Else
						rtxt = "<SPAN OnMouseOver=""" & _MenuID & "US('" & key & "i','" & node.OverImage & "')"" OnMouseOut=""" & _MenuID & "UR('" & key & "i','" & node.Image & "')"" >" & rtxt & "</SPAN>"
					End If
				End If
			Else
				' Without _UpdateTree, rtxt is returned as built, with no rollover.
				rtxt = rtxt
			End If
		Else
			' Without an OverImage, or with _ShowImages off, the built markup is returned
			' unchanged.
			rtxt = rtxt
		End If
	End Sub

#End Region

End Class
