Console.WriteLine("Hello from the selected code")
Console.WriteLine("6 * 7 = " & (6 * 7))
