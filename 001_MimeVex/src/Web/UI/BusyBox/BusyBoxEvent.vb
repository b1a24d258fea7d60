' Members use the lowercase, on-prefixed spelling of browser DOM event attributes, so ToString
' gives that exact attribute name; values count up from 0 in declared order, so inserting a member
' shifts every later value.
Namespace Web.UI.BusyBox
    Public Enum BusyBoxEvent
        onbeforecopy
        onbeforecut
        onbeforeeditfocus
        onbeforepaste
        onblur
        onclick
        oncontextmenu
        oncopy
        oncut
        ondblclick
        ondrag
        ondragend
        ondragenter
        ondragleave
        ondragover
        ondragstart
        ondrop
        onfilterchange
        onfocus
        onhelp
        onkeydown
        onkeypress
        onkeyup
        onlosecapture
        onmousedown
        onmousemove
        onmouseout
        onmouseover
        onmouseup
        onpaste
        onpropertychange
        onreadystatechange
        onresize
        onscroll
        onselectstart
    End Enum
End Namespace
