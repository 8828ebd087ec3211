using System;
using SunatConServices.classes;

namespace SunatConServices
{
    class Program
    {
        // The arguments follow clsSunat's constructor, then sendDocument; cModel, cAmbiente and
        // the provider (Transmisor, OSE) are given once, and aCredGRE takes what follows.
        static void Main(string[] args)
        {
            if (args.Length < 13)
            {
                Console.WriteLine("SunatConServices cModel cAmbiente cUserName cPassword Transmisor lRevDev PathFileXML outputResponse PathCertificate PassCertificate opcWS IdCBaja Consola [aCredGRE...]");
                return;
            }
            new clsSunat(args[0], args[1], args[2], args[3], args[4], bool.Parse(args[5]))
                .sendDocument(args[6], args[7], args[8], args[9], args[0], args[10], args[11], bool.Parse(args[12]), args[4], args[13..], args[1]);
        }
    }
}
