/*
 * Contract that builds the MandantenKonfig for one company number and returns it with any
 * exception.
 */
using System;
using WinMailPro.Service;

namespace WinMailPro.Contracts.Services
{
    public interface IKonfigService
    {
        (MandantenKonfig, Exception) MandantenKonfigFactory(int firmenNr);
        
    }
}
