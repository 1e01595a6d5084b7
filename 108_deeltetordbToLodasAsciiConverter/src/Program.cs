/*
 * Entry point that wires concrete services into a controller, which checks the command-line
 * arguments, parses them into a StarterArg, builds an output writer from it and runs the file
 * conversion. Each outcome becomes a process exit code: 0 on success, negative values for each
 * failure kind.
 */
using System;
using de.eltetor.dbToLodasAsciiConverter.boundary;
using de.eltetor.dbToLodasAsciiConverter.controller;
using de.eltetor.dbToLodasAsciiConverter.controller.converter;
using de.eltetor.dbToLodasAsciiConverter.controller.@interface;
using de.eltetor.dbToLodasAsciiConverter.entity;

namespace de.eltetor.dbToLodasAsciiConverter.starter
{
	public class Program
	{
		/// <summary>
		/// The value returned by Run becomes the process exit code.
		/// </summary>
		public static int Main(string[] args)
		{
			var controller = new ProgramController(new ArgsConverter(), 
				new OutputWriterBuilder(), 
				new ReadFileService(), 
				new LineConverter(), 
				new BewegungsdatenRohDataRohDataConverter());
			return controller.Run(args);
		}
	}

	/// <summary>
	/// Holds the injected collaborators, which Run only reads and passes on to the conversion
	/// service.
	/// </summary>
	public class ProgramController
	{
		#region Attributes

		private readonly IArgsConverter _argsConverter;
		private IOutputWriterBuilder    _outputWriterBuilder = null;
		private IReadFileService        _readfileService     = null;
		private ILineConverter          _lineConverter = null;
		private IBewegungsdatenRohDataConverter _bewegungsRohdatenConverter = null;

		#endregion

		#region Constructor

		public ProgramController(IArgsConverter converter, 
			IOutputWriterBuilder builder, 
			IReadFileService readFileService, 
			ILineConverter lineConverter, 
			IBewegungsdatenRohDataConverter bewegungsdatenRohDataRohDataConverter)
		{
			_argsConverter = converter;
			_outputWriterBuilder = builder;
			_readfileService = readFileService;
			_lineConverter = lineConverter;
			_bewegungsRohdatenConverter = bewegungsdatenRohDataRohDataConverter;
		}



		#endregion

		#region other Methods

		/// <summary>
		/// Works in a fixed order: argument count, then parsing, then output writer, then
		/// conversion, and stops at the first failure.
		/// </summary>
		public int Run(string[] args)
		{
			// A wrong argument count prints the usage text, listing each option with a "--"
			// prefix, and returns -1 before any parsing happens.
			if (!_argsConverter.IsLengthCorrect(args))
			{
				Console.WriteLine("de.eltetor.dbToLodasAsciiConverter");
				Console.WriteLine("Version: 1.0");
				Console.WriteLine("Entwickler: Muster, Max");
				Console.WriteLine("Beschreibung:");
				Console.WriteLine("Tool zur Konvertierung von Daten in das LodasAscii-Importformat.");
				Console.WriteLine("");
				Console.WriteLine("Parameter fehlerhaft.");
				Console.WriteLine("");
				Console.WriteLine("Folgende Parameter werden erwartet:");
				Console.WriteLine("-----------------------------------");
				Console.WriteLine("--" + ArgsConverter.Berater + " = Beraternummer");
				Console.WriteLine("--" + ArgsConverter.Mandant + " = Mandantennummer");
				Console.WriteLine("--" + ArgsConverter.Inputfile + " = Pfad + Filename des Inputfiles");
				Console.WriteLine("--" + ArgsConverter.Outputfile + " = Pfad + Filename des Outputfiles");
				Console.WriteLine("--" + ArgsConverter.Errorfile + " = Pfad + Filename des Errorfiles");
				Console.WriteLine("--" + ArgsConverter.Target + " = Datev Zielprogramm ( " + TargetEnum.LODAS + " oder " + TargetEnum.LUG + " )");
				return -1;
			}

			//Convert StarterArgs
			StarterArg myStarterArg = _argsConverter.ToStarterArg(args);
			// A null result and an incomplete one are both rejected with -2, and the raw arguments
			// are echoed.
			if (myStarterArg == null || !myStarterArg.IsCorrect())
			{
				Console.WriteLine("Parameter fehlerhaft. Args. StarterArg konnten nicht komplett analysiert werden. " + string.Join(" ", args));
				return -2;
			}

			// Build runs outside the try block, so any exception it throws is not mapped to an
			// exit code and leaves Main unhandled.
			var boundary = new ConvertToLodasAsciiFileService(myStarterArg, 
				_outputWriterBuilder.Build(myStarterArg), 
				_readfileService,
				_lineConverter, 
				_bewegungsRohdatenConverter);
			
			// The specific handlers must come before the general Exception handler, because C#
			// rejects a catch clause that an earlier clause already covers.
			try
			{
				//Convert to AsciiFile
				boundary.ToAsciiFile();
			}
			catch (System.IO.DirectoryNotFoundException e)
			{
				Console.WriteLine(e.Message ?? "");
				return -3;
			}
			catch (System.IO.FileNotFoundException e)
			{
				Console.WriteLine(e.Message ?? "");
				return -4;
			}
			catch (IniFileCouldNotCopiedException e)
			{
				// Only the inner exception's message is printed, so this handler depends on
				// InnerException being set.
				Console.WriteLine(e.InnerException.Message ?? "");
				return -5;
			}
			catch (Exception e)
			{
				// Any other failure returns -99 and prints both the thrown type and the innermost
				// exception's type and message.
				Console.WriteLine("unbekannter Fehler aufgetreten!\n " + e.GetType());
				Console.WriteLine("BaseException: Type:{0}\nMessage: {1}", e.GetBaseException().GetType(), e.GetBaseException().Message);
				return -99;
			}

			return 0;
		}

		#endregion
	}
}
