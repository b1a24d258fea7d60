' Row change kinds; NONE is last, so value 0 means INSERT.
Namespace Web.UI.XGrid.Components.Model
  Public Enum UpdateAction
    INSERT
    UPDATE
    DELETE
    NONE
  End Enum
End Namespace
