Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Runtime.InteropServices

' Obecne informace o sestaveni jsou rizeny nasledujici
' sadou atributu. Menenim hodnot techto atributu se meni 
' informace spojena s tímto sestavením

' Pro nastaveni viditelnosti jednotliveho typu v sestaveni
' na COM jsou dostupne atributy ComVisible. Nastaveni ComVisible na True zviditelni 
' typ v techto prostredich.
' Pokud potrebujete ze sestaveni na COM pristoupit k typu, nastavte atribut Comvisible
' na typu na hodnotu True.
<Assembly: ComVisible(False)>

' GUID nasledujiciho ID je pouzito pro ID typelib pokud bude tento projekt zobrazen na COM
<Assembly: Guid("b27f36ac-0103-45a7-aab6-b5a66466af3b")>
