' Byte-sized names of the four colour maps used for rendering matrices.
Namespace Graphics.ColorSchema

Public Enum eColorSchema As Byte
  Bone
  Copper
  Hot
  Jet
End Enum

End Namespace
