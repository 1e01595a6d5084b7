/*
 * Reports an element discriminator the JSON converter could not match. It keeps the raw value and
 * a fixed multi-line message built once in the constructor.
 */
using System;

namespace Dravitia.AVA.IO
{
    public class InvalidJsonDiscriminatorException : Exception
    {
        public InvalidJsonDiscriminatorException(string actualDiscriminator)
        {
            ActualDiscriminator = actualDiscriminator;

            // A null discriminator, as when no discriminator property exists, shows as an empty
            // value after "The given value was:".
            _exceptionMessage = $"Error encountered during deserialization of IElementDto." +
                                $"{Environment.NewLine}" +
                                $"The discriminator property was not valid." +
                                $"{Environment.NewLine}" +
                                $"The given value was: {actualDiscriminator}" +
                                $"{Environment.NewLine}" +
                                $"Please ensure a valid discriminator is given";
        }

        private readonly string _exceptionMessage;
        public override string Message => _exceptionMessage;

        public string ActualDiscriminator { get; }
    }
}
