// Stand-in for the TAPI control (a COM server) and the telephone lines behind it, which cannot be
// had on this machine. It is compiled into pelraRel when the build is not on Windows, and TAPI's
// CoClass names it there. Its lines are the provider names listed in TAPI_LINES (separated by
// ";"); the numbers listed in TAPI_BUSY are busy, every other number answers. Each dialled
// number is printed with its line. Its events reach .NET handlers through __TAPI_EventProvider
// and its __TAPI_SinkHelpers: this object is their connection-point container for __TAPI.
namespace pelraRel
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.InteropServices;

    public class TAPIStandIn : TAPI, UCOMIConnectionPointContainer
    {
        public const int ErrorNoLine = 2;

        private readonly string[] lines = Setting("TAPI_LINES");
        private readonly string[] busyNumbers = Setting("TAPI_BUSY");
        private readonly ConnectionPoint connectionPoint;
        private readonly __TAPI_EventProvider provider;
        private int callLine = -1;
        private string callNumber;

        public TAPIStandIn()
        {
            this.connectionPoint = new ConnectionPoint(this);
            this.provider = new __TAPI_EventProvider(this);
        }

        private static string[] Setting(string name)
        {
            return (Environment.GetEnvironmentVariable(name) ?? "").Split(new[] { ';' }, StringSplitOptions.RemoveEmptyEntries);
        }

        public int LineCount { get { return this.lines.Length; } }

        public cTapiLine this[int nLine] { get { return new Line(nLine, this.lines[nLine]); } }

        public int LastError { get; private set; }

        public bool Dial(int nLine, string sPhoneNumber)
        {
            if (!this.CheckLine(nLine, Action.Dialing))
            {
                return false;
            }
            Console.WriteLine("TAPI stand-in: dialling {0} on line #{1} {2}", sPhoneNumber, nLine, this.lines[nLine]);
            this.callLine = nLine;
            this.callNumber = sPhoneNumber;
            this.connectionPoint.Fire(sink => sink.Dialing(nLine, sPhoneNumber, 0));
            if (Array.IndexOf(this.busyNumbers, sPhoneNumber) >= 0)
            {
                this.connectionPoint.Fire(sink => sink.Busy());
                this.connectionPoint.Fire(sink => sink.Disconnected());
            }
            else
            {
                this.connectionPoint.Fire(sink => sink.Connected());
            }
            return true;
        }

        public bool HangUp()
        {
            if (this.callLine < 0)
            {
                return false;
            }
            int line = this.callLine;
            this.callLine = -1;
            this.connectionPoint.Fire(sink => sink.HangingUp(line, this.callNumber, 0));
            this.connectionPoint.Fire(sink => sink.Idle());
            return true;
        }

        public void CloseLine()
        {
            this.HangUp();
        }

        public bool LineConfig(int nLine)
        {
            return this.CheckLine(nLine, Action.Config);
        }

        public bool DialProperties(int nLine)
        {
            return this.CheckLine(nLine, Action.Properties);
        }

        public string get_ErrorString(int nError)
        {
            switch (nError)
            {
                case 0: return "";
                case ErrorNoLine: return "The line does not exist.";
                default: return "Unknown error " + nError + ".";
            }
        }

        public void ShowAboutBox()
        {
            Console.WriteLine("TAPI stand-in: lines from TAPI_LINES, busy numbers from TAPI_BUSY; no telephone is used.");
        }

        private bool CheckLine(int nLine, Action action)
        {
            if (nLine >= 0 && nLine < this.lines.Length)
            {
                this.LastError = 0;
                return true;
            }
            this.LastError = ErrorNoLine;
            this.connectionPoint.Fire(sink => sink.Error(action, ErrorNoLine, this.get_ErrorString(ErrorNoLine)));
            return false;
        }

        public event __TAPI_HangingUpEventHandler HangingUp { add { this.provider.add_HangingUp(value); } remove { this.provider.remove_HangingUp(value); } }
        public event __TAPI_ErrorEventHandler Error { add { this.provider.add_Error(value); } remove { this.provider.remove_Error(value); } }
        public event __TAPI_DialingEventHandler Dialing { add { this.provider.add_Dialing(value); } remove { this.provider.remove_Dialing(value); } }
        public event __TAPI_IdleEventHandler Idle { add { this.provider.add_Idle(value); } remove { this.provider.remove_Idle(value); } }
        public event __TAPI_DisconnectedEventHandler Disconnected { add { this.provider.add_Disconnected(value); } remove { this.provider.remove_Disconnected(value); } }
        public event __TAPI_ConnectedEventHandler Connected { add { this.provider.add_Connected(value); } remove { this.provider.remove_Connected(value); } }
        public event __TAPI_BusyEventHandler Busy { add { this.provider.add_Busy(value); } remove { this.provider.remove_Busy(value); } }

        public void EnumConnectionPoints(out UCOMIEnumConnectionPoints ppEnum)
        {
            // Throws NotImplementedException, whereas a COM connection-point container answers
            // this call with an enumerator of its connection points.
            throw new NotImplementedException();
        }

        public void FindConnectionPoint(ref Guid riid, out UCOMIConnectionPoint ppCP)
        {
            if (riid != typeof(__TAPI).GUID)
            {
                throw new COMException("No connection point for " + riid, unchecked((int)0x80040200));
            }
            ppCP = this.connectionPoint;
        }

        private sealed class Line : cTapiLine
        {
            public Line(int lineID, string providerInfo)
            {
                this.LineID = lineID;
                this.ProviderInfo = providerInfo;
            }

            public int LineID { get; private set; }

            public string ProviderInfo { get; private set; }
        }

        private sealed class ConnectionPoint : UCOMIConnectionPoint
        {
            private readonly UCOMIConnectionPointContainer container;
            private readonly Dictionary<int, __TAPI> sinks = new Dictionary<int, __TAPI>();
            private int nextCookie = 1;

            public ConnectionPoint(UCOMIConnectionPointContainer container)
            {
                this.container = container;
            }

            public void Fire(Action<__TAPI> raise)
            {
                foreach (__TAPI sink in new List<__TAPI>(this.sinks.Values))
                {
                    raise(sink);
                }
            }

            public void GetConnectionInterface(out Guid pIID)
            {
                pIID = typeof(__TAPI).GUID;
            }

            public void GetConnectionPointContainer(out UCOMIConnectionPointContainer ppCPC)
            {
                ppCPC = this.container;
            }

            public void Advise(object pUnkSink, out int pdwCookie)
            {
                pdwCookie = this.nextCookie++;
                // The sink is cast directly, so a sink without __TAPI throws InvalidCastException,
                // whereas a COM connection point asks the sink for the interface and returns an
                // error code when it is missing.
                this.sinks.Add(pdwCookie, (__TAPI)pUnkSink);
            }

            public void Unadvise(int dwCookie)
            {
                // An unknown cookie is silently ignored here, whereas a COM connection point
                // reports an error for it.
                this.sinks.Remove(dwCookie);
            }

            public void EnumConnections(out UCOMIEnumConnections ppEnum)
            {
                // Throws NotImplementedException, whereas a COM connection point answers this call
                // with an enumerator of its current connections.
                throw new NotImplementedException();
            }
        }
    }
}
