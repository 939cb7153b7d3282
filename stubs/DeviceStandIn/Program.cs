// The stand-in printer: a console program that plays the network printer the programs manage, for runs and tests
// on this machine. Its SNMP agent (SnmpAgent.cs) answers v1/v2c GET, GETNEXT and SET on UDP from the MIB in
// DeviceStandIn.mib.txt; its OpenAPI endpoint (OpenApiEndpoint.cs) answers the SDK's SOAP messages on TCP
// 127.0.0.1. Every option is "--name value":
//   --snmp-port N             UDP port of the SNMP agent (161)
//   --read-community NAME     community for reading (public)
//   --write-community NAME    community for writing (private)
//   --sys-object-id OID       sysObjectID.0 (one of the Tougou family)
//   --openapi-port N          TCP port of the OpenAPI endpoint (50001; 0 picks a free one)
//   --openapi-user NAME       OpenAPI user name (user)
//   --openapi-password PWD    OpenAPI password (password)
//   --admin-password PWD      administrator password (admin)
using System;
using System.Collections.Generic;
using System.Net;
using System.Threading;

namespace DeviceStandIn
{
    public static class Program
    {
        public static int Main(string[] args)
        {
            int snmpPort = 161;
            int openApiPort = 50001;
            var agent = new SnmpAgent();
            var openApi = new OpenApiEndpoint(agent);
            var options = new Dictionary<string, Action<string>>
            {
                { "--snmp-port", v => snmpPort = int.Parse(v) },
                { "--read-community", v => agent.ReadCommunity = v },
                { "--write-community", v => agent.WriteCommunity = v },
                { "--sys-object-id", v => agent.SysObjectId = v },
                { "--openapi-port", v => openApiPort = int.Parse(v) },
                { "--openapi-user", v => openApi.User = v },
                { "--openapi-password", v => openApi.Password = v },
                { "--admin-password", v => openApi.AdminPassword = v },
            };
            for (int i = 0; i < args.Length; i += 2)
            {
                if (!options.ContainsKey(args[i]) || i + 1 >= args.Length)
                {
                    Console.Error.WriteLine("usage: DeviceStandIn.exe [" + string.Join(" N] [", options.Keys) + " N]");
                    return 2;
                }
                options[args[i]](args[i + 1]);
            }
            agent.Start(IPAddress.Any, snmpPort);
            Console.WriteLine("DeviceStandIn: SNMP agent on UDP port " + agent.Port + " (read '" + agent.ReadCommunity + "', write '" + agent.WriteCommunity + "', sysObjectID " + agent.SysObjectId + ")");
            openApi.Start(openApiPort);
            Console.WriteLine("DeviceStandIn: OpenAPI on http://127.0.0.1:" + openApi.Port + "/OpenAPI (user '" + openApi.User + "')");
            Thread.Sleep(Timeout.Infinite);
            return 0;
        }
    }
}
