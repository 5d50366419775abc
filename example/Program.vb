' Does MMC's part: lists the snap-in with its About, loads it into the console stand-in, shows the tree.

Module Program
    Sub Main()
        Dim entry = MMCConsole.Entry(GetType(SampleSnapin))
        Console.WriteLine("{0} | {1} | {2} | {3}", entry.Name, entry.Provider, entry.Version,
                          MMCConsole.AboutOf(GetType(SampleSnapin)).Description)
        Dim mmc As New MMCConsole
        mmc.Load(GetType(SampleSnapin))
        Console.Write(mmc.Tree())
        Console.WriteLine("{0} scope images, {1} result-pane images", mmc.ScopeImages.Count, mmc.ResultImages.Count)
    End Sub
End Module
