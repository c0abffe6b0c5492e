System.Console.WriteLine(string.Join(",", System.IO.Directory.GetFiles("/tmp/x/ci", "*.pdf")));
