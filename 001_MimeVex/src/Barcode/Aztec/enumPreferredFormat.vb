Namespace Barcode.Aztec
    Public Enum enumPreferredFormat
        'Compact formats may be used to avoid printing scanner alignment marks. 

        'Full formats (other than compact format) have a reference grid and scanner alignment marks.

		pfAuto
		''' <summary>
		''' Values follow declaration order: pfAuto 0, pf15X15_Compact 1, pf19X19 2. Inserting a
		''' size shifts every value after it.
		''' </summary>
		pf15X15_Compact
		pf19X19
		pf19X19_Compact
		pf23X23
		pf23X23_Compact
		pf27X27
		pf27X27_Compact
		pf31X31
		pf37X37
		pf41X41
		pf45X45
		pf49X49
		pf53X53
		pf57X57
		pf61X61
		pf67X67
		pf71X71
		pf75X75
		pf79X79
		pf83X83
		pf87X87
		pf91X91
		pf95X95
		pf101X101
		pf105X105
		pf109X109
		pf113X113
		pf117X117
		pf121X121
		pf125X125
		pf131X131
		pf135X135
		pf139X139
		pf143X143
		pf147X147
		pf151X151

    End Enum
End Namespace
