Module Cat_KHF

    ''''''''''''''''''''''''''''''''
    '   KHF catalogue
    ''''''''''''''''''''''''''''''''
    ' The KHF tables are not part of the sources. Run.Execute skips the procedures this module
    ' lacks and leaves KVar as it was, and GaltaZo.CFG has no [KHF] section, so KHF is never offered.

End Module
