' Builds the HTML image tags that go before one tree node's label, and can wrap the accumulated
' markup in a hover span whose mouse handlers call script functions named from menuId.
' AppendNodeImages chooses between a node image, a toggle or folder icon from the sys folder, and
' a one-pixel spacer. The choice depends on the node's image names, expanded state, child count
' and whether it is the selected node, and on the control's display flags. It also writes the
' class fields nodeId, upTreeAttr and upTreeAttr1, and every tag it gives an ID gets nodeId plus
' the suffix "i" or "pm".
Option Strict On
Option Explicit On
Imports System.Web
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Xheo.Licensing

Partial Public Class MELDENORTreeMenu
    Inherits WebControl

    ''' <summary>
    ''' Appends the image markup for one node to mnuitem, the only argument written back; mNode,
    ''' attrs and selectedKey are only read. The result also depends on the fields showImages,
    ''' expandIcons, showFolders, enableTree and fullRollover.
    ''' </summary>
    Private Sub AppendNodeImages(ByRef mNode As MELDENORNode, ByRef mnuitem As String, ByRef attrs As String, ByRef selectedKey As String)
        ' keyTrue and keyEx stay Nothing unless the node has an OverImage; VB's & operator treats
        ' Nothing as an empty string, so without an OverImage these variables add no key1
        ' attribute to the tags.
        Dim nodeKey, keyTrue, keyEx, trSuffix As String
        nodeKey = mNode.Key
        If Len(mNode.OverImage) <> 0 Then
            keyTrue = " key1=""true"""
            keyEx = " key1=""ex"""
        End If
        ' trSuffix switches between two icon variants, for example sys/f.gif and sys/f_tr.gif;
        ' inside the node-image branch below showImages is already true, so there the suffix is
        ' always _tr.
        If showImages Then
            trSuffix = "_tr"
        Else
            trSuffix = ""
        End If
        ' upTreeAttr and upTreeAttr1 are fields that are reassigned only when fullRollover is on;
        ' otherwise the tags below reuse whatever values they already hold. The sys/fo and sys/f
        ' folder icons never carry them.
        If fullRollover Then
            If enableTree Then
                upTreeAttr = "uptree"
                upTreeAttr1 = "uptree1"
            Else
                upTreeAttr = ""
                upTreeAttr1 = ""
            End If
        End If
        ' nodeId is a field, not a local, so the value remains set after this call; for menuId
        ' "m1" and key "5" it becomes "m15", giving the IDs "m15i" for the node image and "m15pm"
        ' for the icon.
        nodeId = mNode.Key
        nodeId = menuId & nodeId
        ' This branch needs both a node image and showImages; otherwise only sys icons or a spacer
        ' are emitted. In every sub-case here, showFolders puts the node image before the icon,
        ' and without it the icon comes first.
        If Len(mNode.Image) <> 0 And showImages Then
            If mNode.Expanded Then
                ' An expanded node without an ExpandedImage falls back to Image, named "image",
                ' with a fixed key1="true" that does not depend on OverImage; with expandIcons it
                ' is paired with sys/pl.gif whatever the child count.
                If Len(mNode.ExpandedImage) = 0 Then
                    If expandIcons Then
                        If showFolders Then
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " key1=""true""><IMG SRC=""" & impath & _
                                "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                        Else
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & _
                                "><IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " key1=""true"">"
                        End If
                    Else
                        mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                            " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " key1=""true"">"
                    End If
                Else
                    ' With an ExpandedImage the tag is named "eximage" and carries keyTrue, so
                    ' key1 appears only when the node has an OverImage.
                    If expandIcons Then
                        ' A child count of zero selects the sys/fo icon without uptree attributes;
                        ' any nonzero count selects sys/mi.gif together with upTreeAttr and
                        ' upTreeAttr1.
                        If mNode.Children = 0 Then
                            If showFolders Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & keyTrue & "><IMG SRC=""" & impath & "sys/fo" & trSuffix & _
                                    ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" >"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/fo" & trSuffix & ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & _
                                    " BORDER=""0"" ><IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & keyTrue & ">"
                            End If
                        Else
                            If showFolders Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyTrue & "><IMG SRC=""" & impath & _
                                    "sys/mi.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/mi.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & _
                                    "><IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyTrue & ">"
                            End If
                        End If
                    Else
                        ' Without expandIcons only the expanded image is emitted, with no icon,
                        ' and upTreeAttr1 is added regardless of the child count.
                        mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                            " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyTrue & ">"
                    End If
                End If
            Else
                ' The collapsed branch forks on whether selectedKey equals this node's key.
                If selectedKey = mNode.Key Then
                    ' A selected collapsed node with children shows its normal Image beside
                    ' sys/pl.gif, tagged with keyEx.
                    If mNode.Children > 0 Then
                        If expandIcons Then
                            If showFolders Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyEx & "><IMG SRC=""" & impath & _
                                    "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & _
                                    "><IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyEx & ">"
                            End If
                        Else
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyEx & ">"
                        End If
                    Else
                        ' A selected collapsed leaf shows its ExpandedImage rather than Image,
                        ' using the same sys/fo icon as the expanded leaf case above, and it gets
                        ' no uptree attributes.
                        If expandIcons Then
                            If showFolders Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0""  " & keyEx & "><IMG SRC=""" & impath & "sys/fo" & trSuffix & _
                                    ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" >"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/fo" & trSuffix & ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & _
                                    " BORDER=""0"" ><IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0""  " & keyEx & ">"
                            End If
                        Else
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.ExpandedImage & """ name=""eximage"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0""  " & keyEx & ">"
                        End If
                    End If
                Else
                    ' An unselected collapsed node always uses Image; with expandIcons, a node
                    ' with children gets sys/pl.gif and a leaf gets sys/f.
                    If expandIcons Then
                        If mNode.Children > 0 Then
                            If showFolders Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyEx & "><IMG SRC=""" & impath & _
                                    "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & _
                                    "><IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyEx & ">"
                            End If
                        Else
                            If showFolders Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0""  " & keyEx & "><IMG SRC=""" & impath & "sys/f" & trSuffix & _
                                    ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" >"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/f" & trSuffix & ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & _
                                    " BORDER=""0"" ><IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                                    " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0""  " & keyEx & ">"
                            End If
                        End If
                    Else
                        ' Without expandIcons no icon is added, and upTreeAttr1 is emitted whether
                        ' or not the node has children.
                        mnuitem &= "<IMG SRC=""" & impath & mNode.Image & """ name=""image"" ID=""" & nodeId & "i"" " & imageAlign & " " & attrs & _
                            " WIDTH=""" & imgWidth & """ HEIGHT=""" & ImgHeight & """ BORDER=""0"" " & upTreeAttr1 & " " & keyEx & ">"
                    End If
                End If
            End If
        Else
            ' InStr is 1-based and returns 0 when "~img" is absent, so >= 1 means the marker
            ' appears anywhere in the text.
            If InStr(mNode.Text, "~img") >= 1 Then
                ' This replaces mnuitem with an empty string instead of appending to it, which
                ' drops any markup the caller passed in.
                mnuitem = ""
            Else
                ' Without a node image the same state tree picks only a sys icon with an ID ending
                ' in "pm": fo or mi when expanded, pl for collapsed parents, fo for a selected
                ' collapsed leaf and f for other leaves.
                If mNode.Expanded Then
                    If expandIcons Then
                        If mNode.Children = 0 Then
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/fo" & trSuffix & ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" >"
                        Else
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/mi.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                        End If
                    Else
                        ' Without expandIcons a spacer one pixel wide and lineHeight tall is
                        ' emitted, with no ID; sys/to.gif is used for expanded nodes and selected
                        ' leaves, and sys/t.gif for the rest.
                        mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/to.gif"" " & imageAlign & " " & attrs & " WIDTH=""1"" HEIGHT=""" & lineHeight & """  BORDER=""0"" " & keyEx & ">"
                    End If
                Else
                    If selectedKey = mNode.Key Then
                        If mNode.Children > 0 Then
                            If expandIcons Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/t.gif"" " & imageAlign & " " & attrs & " WIDTH=""1"" HEIGHT=""" & lineHeight & """  BORDER=""0"" " & keyEx & ">"
                            End If
                        Else
                            If expandIcons Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/fo" & trSuffix & ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" >"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/to.gif"" " & imageAlign & " " & attrs & " WIDTH=""1"" HEIGHT=""" & lineHeight & """  BORDER=""0"" " & keyEx & ">"
                            End If
                        End If
                    Else
                        If expandIcons Then
                            If mNode.Children > 0 Then
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/pl.gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" " & upTreeAttr & ">"
                            Else
                                mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/f" & trSuffix & ".gif"" ID=""" & nodeId & "pm"" " & imageAlign & " " & attrs & " BORDER=""0"" >"
                            End If
                        Else
                            mnuitem = mnuitem & "<IMG SRC=""" & impath & "sys/t.gif"" " & imageAlign & " " & attrs & " WIDTH=""1"" HEIGHT=""" & lineHeight & """  BORDER=""0"" " & keyEx & ">"
                        End If
                    End If
                End If
            End If
        End If
        ' The hover wrapper needs OverImage, showImages and enableTree. It wraps the whole of
        ' mnuitem, including markup the caller built before this call, so an empty mnuitem still
        ' gets an empty SPAN. Its handlers call menuId & "US" with the OverImage and menuId & "UR"
        ' with the image or images to restore.
        If Len(mNode.OverImage) <> 0 And showImages Then
            If enableTree Then
                If mNode.Expanded Then
                    If mNode.Children = 0 Then
                        ' An expanded leaf is left unwrapped even when it has an OverImage.
                        mnuitem = mnuitem
                    Else
                        ' With fullRollover the restore call receives both Image and
                        ' ExpandedImage; otherwise an expanded parent passes only ExpandedImage.
                        If fullRollover Then
                            mnuitem = "<SPAN OnMouseOver=""" & menuId & "US('" & nodeKey & "i','" & mNode.OverImage & "')"" OnMouseOut=""" & _
                                menuId & "UR('" & nodeKey & "i','" & mNode.Image & "','" & mNode.ExpandedImage & "')"" >" & mnuitem & "</SPAN>"
                        Else
                            ' The script calls pass nodeKey & "i", built from the bare node key, not
                            ' nodeId, so the argument carries no menuId prefix.
                            mnuitem = "<SPAN OnMouseOver=""" & menuId & "US('" & nodeKey & "i','" & mNode.OverImage & "')"" OnMouseOut=""" & _
                                menuId & "UR('" & nodeKey & "i','" & mNode.ExpandedImage & "')"" >" & mnuitem & "</SPAN>"
                        End If
                    End If
                Else
                    ' For collapsed nodes without fullRollover the restore argument is Image,
                    ' including for a selected leaf whose tag above was built from ExpandedImage.
                    If fullRollover Then
                        mnuitem = "<SPAN OnMouseOver=""" & menuId & "US('" & nodeKey & "i','" & mNode.OverImage & "')"" OnMouseOut=""" & _
                            menuId & "UR('" & nodeKey & "i','" & mNode.Image & "','" & mNode.ExpandedImage & "')"" >" & mnuitem & "</SPAN>"
                    Else
                        mnuitem = "<SPAN OnMouseOver=""" & menuId & "US('" & nodeKey & "i','" & mNode.OverImage & "')"" OnMouseOut=""" & _
                            menuId & "UR('" & nodeKey & "i','" & mNode.Image & "')"" >" & mnuitem & "</SPAN>"
                    End If
                End If
            Else
                ' This self-assignment leaves the markup built above unwrapped when enableTree is
                ' off.
                mnuitem = mnuitem
            End If
        Else
            ' This self-assignment leaves the markup unwrapped when there is no OverImage or
            ' showImages is off.
            mnuitem = mnuitem
        End If
    End Sub

End Class
