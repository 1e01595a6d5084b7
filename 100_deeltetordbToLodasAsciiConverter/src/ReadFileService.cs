/*
 * Reads a text file line by line into a list and reports the line count on the console.
 */
using System;
using System.Collections.Generic;
using System.IO;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;

namespace de.eltetor.dbToLodasAsciiConverter.controller
{
    public class ReadFileService: IReadFileService
    {
        public List<string> ReadFile(string file)
        {
            var result = new List<string>();
            // StreamReader throws if the file is missing. An empty file yields an empty list.
            using (var sr = new StreamReader(file))
            {
                var line = sr.ReadLine();

                while (line != null)
                {
                    result.Add(line);
                    line = sr.ReadLine();
                }
            }

            // The count includes blank lines, because every line is added without filtering.
            Console.WriteLine("Erfolgreich " + result.Count + " Datensätze ausgelesen.");
            return result;
        }
    }
}
