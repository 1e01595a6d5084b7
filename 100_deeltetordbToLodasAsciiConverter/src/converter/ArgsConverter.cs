/*
 * Turns the command line into a StarterArg by scanning for known keys and taking the argument
 * after each key as its value. Exactly twelve arguments, meaning six key-value pairs, are
 * required. For any other count, or for null, the result is null.
 */
using System;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.controller.converter
{
    public class ArgsConverter : IArgsConverter
    {
        public static string Berater = "berater";
        public static string Mandant = "mandant";
        public static string Inputfile = "inputfile";
        public static string Outputfile = "outputfile";
        public static string Errorfile = "errorfile";
        public static string Target = "target";

        public StarterArg ToStarterArg(string[] args)
        {
            if (args == null)
            {
                return null;
            }

            if (args.Length != 12)
            {
                return null;
            }


            var starterArg = new StarterArg();

            for (var i = 0; i < args.Length; i++)
            {
                // Leading and trailing dashes and spaces are removed and case is ignored. Keys
                // match by substring, so both "--Berater" and "beraternr" set Berater.
                string arg = args[i].Trim(new char[]{'-'}).Trim().ToLower();
                if (arg.Contains(Berater))
                {
                    // GetNextValue advances i past the value, so a value is never itself tested as
                    // a key.
                    starterArg.Berater = GetNextValue(args, ref i);
                }

                if(arg.Contains(Mandant))
                {
                    starterArg.Mandant = GetNextValue(args, ref i);
                }

                if(arg.Contains(Inputfile))
                {
                    starterArg.FileInput = GetNextValue(args, ref i);
                }

                if(arg.Contains(Outputfile))
                {
                    starterArg.FileOutput = GetNextValue(args, ref i);
                }

                if(arg.Contains(Errorfile))
                {
                    starterArg.FileError = GetNextValue(args, ref i);
                }
                
                if (arg.Contains(Target))
                {
                   var targetValue = GetNextValue(args, ref i);
                   // A target value that matches neither name leaves Target at its default.
                   if (targetValue.ToLower().Equals(TargetEnum.LODAS.ToString().ToLower()))
                   {
                       starterArg.Target = TargetEnum.LODAS;
                   }
                   else if(targetValue.ToLower().Equals(TargetEnum.LUG.ToString().ToLower()))
                   {
                       starterArg.Target = TargetEnum.LUG;
                   }
                }
                
              
            }

            return starterArg;
        }
        public bool IsLengthCorrect(string[] args)
        {
            return args.Length == 12;
        }

        /// <summary>
        /// Returns the following argument and advances the index. When the key is the last
        /// argument, it returns an empty string and leaves the index unchanged.
        /// </summary>
        private string GetNextValue(string[] args, ref int i)
        {
            var returnArg = "";
            if ((i + 1) < args.Length)
            {
                returnArg = args[i + 1];
                i = i + 1;
            }

            return returnArg;
        }
    }
}
