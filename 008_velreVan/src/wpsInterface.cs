/*
 * Sends drawing, setting and math requests to a CAD host and routes the host's callbacks back to
 * delegates. Every request fills the one static request buffer `wps.m_data` with an action code, a
 * string count and input values, then runs `DoCommand` and reads the answer back out of the same
 * buffer. A `wpsInterface` must be constructed before any call. Construction creates the
 * connector, records whether `Init` succeeded, and registers a `WpsCbFunc` COM object through
 * which the host delivers picked points, dynamic points, resets and command notifications.
 * Connector, init flag and callback delegates are all static, so a new construction replaces them
 * for every existing `Settings`, `Draw` and `Math` object as well.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using solrevoWpsCom;
using solrevoWpsCom.solrevoWpsComIf;

namespace velreVan
{
#region new classes
    //
    // Document-Event ids
    //
    public class DocumentConst
    {
        /// <summary>
        /// Fixed integer ids for document events, such as save, activation, creation, autosave and
        /// closing.
        /// </summary>
        public const int SAVE = 127;
        public const int DEACTIVATED = 128;
        public const int ACTIVATED = 129;
        public const int CREATED = 130;
        public const int AUTOSAVE = 131;
        public const int CLOSEDWG = 133;
    }
    /// <summary>
    /// Plain id and sub-id pair. Nothing in this class fills or reads it.
    /// </summary>
    public class wpsIds
    {
        public int id;
        public int subid;
    }
#endregion

#region delegate-classes
    /// <summary>
    /// Receives a point the host reports. `WpsCbFunc` builds the `wpsPoint` from the x, y and z the
    /// host passes.
    /// </summary>
    public delegate void solrevoPointFunc(wpsPoint p1);
    public delegate void solrevoResetFunc();
    /// <summary>
    /// Receives the host's notification value, which `CadCallBackFunc` produces by truncating its x
    /// argument to int.
    /// </summary>
    public delegate void solrevoCadCallBackFunc(int action);
#endregion

    //
    // WPS interface-Class
    //
    public class wpsInterface
    {
        //
        // private data
        //
        private static Boolean m_initOK = false;
        /// <summary>
        /// Holds the most recently constructed wrapper. It is reached only through the private
        /// `Instance` property, and each construction overwrites it.
        /// </summary>
        private static wpsInterface mInstance = null;
        /// <summary>
        /// The one connector every method and nested class sends through. Its `m_data` buffer is
        /// shared, so requests must not overlap: a second request started before the first has read
        /// its result would overwrite the inputs and outputs.
        /// </summary>
        private static WpsConnector wps;

        /// <summary>
        /// The callback targets that the COM object invokes. They are static because `WpsCbFunc`
        /// holds no reference to a wrapper instance and reaches them directly.
        /// </summary>
        private static solrevoPointFunc m_PointFuncRef = null;
        private static solrevoResetFunc m_ResetFuncRef = null;
        private static solrevoPointFunc m_DynamicFuncRef = null;
        private static solrevoCadCallBackFunc m_CadCallBackFuncRef = null;

        //
        // public data
        //
        public solrevoSetting Settings;
        /// <summary>
        /// `Settings`, `Draw` and `Math` hold no state of their own. Any of them, even one taken
        /// from an older wrapper, talks to whatever connector the newest construction created.
        /// </summary>
        public solrevoDraw Draw;
        public solrevoMath Math;
        //
        // COM public data
        //
        static private WpsCbFunc m_theComObj = null;

        //
        // Konstruktor
        //
        public wpsInterface()
        {
            // A fresh connector replaces any earlier one for all nested objects too.
            wps = new WpsConnector();
            // The result of `Init` gates every later request. If it fails, each method returns its
            // local fallback value without calling `DoCommand`.
            m_initOK = wps.Init();

            m_PointFuncRef = null;
            m_ResetFuncRef = null;
            m_DynamicFuncRef = null;
            m_CadCallBackFuncRef = null;

            // Goes through the private property, which only stores the reference.
            Instance = this;

            Settings = new solrevoSetting();
            Draw = new solrevoDraw();
            Math = new solrevoMath();

            // This must run after the callback references are cleared, because the host can call
            // back into the new object as soon as the constructor registers it. The object of an
            // earlier instance leaves the running object table first.
            if (m_theComObj != null)
                m_theComObj.Dispose();
            // Constructing the callback object also registers it, so from this point the host can
            // reach `PointFunc`, `DynamicFunc`, `ResetFunc` and `CadCallBackFunc`.
            m_theComObj = new WpsCbFunc();
        }

        private static wpsInterface Instance
        {
            get
            {
                return mInstance;

            }
            set
            {
                mInstance = value;
            }
        }
        //
        // public functions
        //

        //
        // ART-Interface
        //
        public int Run_Art_Command(String prog,String command)
        {
            // -1 is what the caller gets when the connector did not initialize.
            int result = -1;

            if (!m_initOK)
            {
                return (result);
            }

            // prognr, action and anzStr are set on every call. anzStr is the number of string
            // slots (StringValue1, StringValue2) that carry input.
            wps.m_data.prognr = 0;
            wps.m_data.action = WPSCONST.cRUN_ART_COMMAND;
            wps.m_data.anzStr = 2;
            wps.m_data.StringValue1 = prog;
            wps.m_data.StringValue2 = command;
            // The status that `DoCommand` returns is not used here.
            wps.DoCommand();
            // The host's result comes back in IntValue1, not from the DoCommand return value.
            return (wps.m_data.IntValue1);
        }
        //
        // Optionaler Callback nach jedem WPS Kommando setzen
        //
        public void SetCadCallback(solrevoCadCallBackFunc pFunc)
        {
            // Stored with no init check, and null turns notifications off. The delegate stays in
            // place until replaced, even across `StartGetPoint` or `StartDefaultCommand`, which do
            // not touch it.
            m_CadCallBackFuncRef = pFunc;
        }
        //
        // Mit diesem Kommando wird eine Funktion gestartet, welche immer dann aufgerufen wird, wenn
        // der Anwender einen Punkt im Zeichenbereich eingibt.
        // Die Funktion erzeugt KEINEN neuen Thread.
        //
        public void StartDynamicPoint(solrevoPointFunc pFunc , solrevoResetFunc pReset, solrevoPointFunc pDynamic, String message)
        {
            // The three delegates are stored before the init check, so they are replaced even when
            // no request is sent. `pDynamic` is what `DynamicFunc` invokes with each point the
            // host reports while this mode runs.
            m_PointFuncRef = pFunc;
            m_ResetFuncRef = pReset;
            m_DynamicFuncRef = pDynamic;
            // Without a working connector the method returns silently, leaving the new delegates
            // in place.
            if (!m_initOK)
            {
                return;
            }
            // Same `cGetPoint` action as `StartGetPoint`. The host tells the two modes apart only
            // by `IntValue1` and `IntValue2`.
            wps.m_data.prognr = 0;
            wps.m_data.action = WPSCONST.cGetPoint;
            wps.m_data.anzStr = 1;
            // Unlike StartGetPoint, IntValue2 is 1 here, and IntValue1 is always 1.
            wps.m_data.IntValue1 = 1;
            wps.m_data.IntValue2 = 1;
            wps.m_data.StringValue1 = message;
            wps.DoCommand();
        }
        //
        // Mit diesem Kommando wird die WPS-Funktion "PickPoint" gestartet.
        // Im Stautsfeld kann ein Hinweistext angezeigt werden. Im Zeicheneditor wird der Anwender aufgefordert, einen
        // Punkt einzugeben.
        // Sobald der Anwender einen Punkt eingibt, wird die Point-Funktion aufgerufen,
        // welche den Punkt als Parameter mitbekommt.
        // Die Funktion erzeugt KEINEN neuen Thread.
        // Wenn die RESET-Taste gedrückt wird, dann wird die Reset-Funktion aufgerufen.
        //
        public void StartGetPoint(solrevoPointFunc pFunc, solrevoResetFunc pReset, String message, Boolean firstpoint)
        {
            m_PointFuncRef = pFunc;
            m_ResetFuncRef = pReset;
            // Clearing the dynamic delegate stops a handler left by an earlier `StartDynamicPoint`
            // from still receiving `DynamicFunc` calls during this pick.
            m_DynamicFuncRef = null;

            if (!m_initOK)
            {
                return;
            }
            wps.m_data.prognr = 0;
            wps.m_data.action = WPSCONST.cGetPoint;
            wps.m_data.anzStr = 1;
            // firstpoint is sent as IntValue1 = 1 or 0.
            if (firstpoint)
            {
                wps.m_data.IntValue1 = 1;
            } else
            {
                wps.m_data.IntValue1 = 0;
            }
            wps.m_data.IntValue2 = 0;
            wps.m_data.StringValue1 = message;
            wps.DoCommand();
        }
        //
        // Start new command without Point- and ResetFunction
        //
        public void StartDefaultCommand()
        { 
            // The init check comes first, so with no connector the point and reset delegates from
            // an earlier pick stay set.
            if (!m_initOK)
            {
                return;
            }
            wps.m_data.prognr = 0;
            wps.m_data.action = WPSCONST.cDEFAULT_COMMAND;
            wps.m_data.anzStr = 0;
            // Only the point and reset delegates are cleared. The dynamic and CAD callback
            // delegates keep whatever they held.
            m_PointFuncRef = null;
            m_ResetFuncRef = null;
            wps.DoCommand();
        }

        //
        // Math-Interface
        //
        public class solrevoMath
        {
            /// <summary>
            /// Math is done by the host, not locally. Each method sends its operands and reads the
            /// numeric answer back from the buffer.
            /// </summary>
            public solrevoMath()
            {
            }
            //
            // Berechnet einen Punkt im Polarkoordinatensystem p1
            // mit  dem Winkel win und dem Abstand abst
            //
            public wpsPoint Polar(wpsPoint p1, Double win, Double abst)
            {
                // With no connector the method returns this point unchanged, (0,0,0), which looks
                // the same as a genuine result at the origin.
                wpsPoint p2 = new wpsPoint();
                p2.x = 0;
                p2.y = 0;
                p2.z = 0;

                if (!m_initOK)
                {
                    return (p2);
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cPOLAR;
                wps.m_data.anzStr = 0;
                // DoubleValue1..3 carry the input point and come back overwritten with the result point.
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                // `DoubleValue4` holds the angle and `DoubleValue5` the distance from p1. Their
                // unit and angle convention are whatever the host's `cPOLAR` uses.
                wps.m_data.DoubleValue4 = win;
                wps.m_data.DoubleValue5 = abst;
                wps.DoCommand();
                // The result is read back from the same DoubleValue1..3 slots that held the input.
                p2.x = wps.m_data.DoubleValue1;
                p2.y = wps.m_data.DoubleValue2;
                p2.z = wps.m_data.DoubleValue3;
                return (p2);
            }
            public Double Distance(wpsPoint p1, wpsPoint p2, Boolean dist3D)
            {
                // 0 is the fallback when the connector did not initialize, the same value a real
                // distance between equal points would give.
                if (!m_initOK)
                {
                    return (0);
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cDISTANCE;
                wps.m_data.anzStr = 0;
                // With dist3D true, IntValue1 = 1 and z takes part. Otherwise IntValue1 = 0.
                if (dist3D)
                {
                    wps.m_data.IntValue1 = 1;
                } else
                {
                    wps.m_data.IntValue1 = 0;
                }
                // p1 goes in `DoubleValue1`..3 and p2 in 4..6, the same layout `Angle` and
                // `Draw.Line` use.
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = p2.x;
                wps.m_data.DoubleValue5 = p2.y;
                wps.m_data.DoubleValue6 = p2.z;
                wps.DoCommand();
                // The distance comes back in `DoubleValue1`, replacing p1.x in the buffer.
                return (wps.m_data.DoubleValue1);
            }
            public Double Angle(wpsPoint p1, wpsPoint p2)
            {
                // Takes the same six-value layout as `Distance`, with no `IntValue1` flag. Whether
                // z affects the result is up to the host.
                if (!m_initOK)
                {
                    return (0);
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cANGLE;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = p2.x;
                wps.m_data.DoubleValue5 = p2.y;
                wps.m_data.DoubleValue6 = p2.z;
                wps.DoCommand();
                // The angle comes back in DoubleValue1, overwriting the x of p1 that was sent.
                return (wps.m_data.DoubleValue1);
            }
        }
        //
        // Settings-Klasse
        // 
        public class solrevoSetting
        {
            /// <summary>
            /// Every method sends one host action with one input value and returns what the host
            /// leaves behind. They are setters and queries, not local state.
            /// </summary>
            public solrevoSetting()
            {
            }
            //
            // Projektdaten abfragen
            //
            public String Project(String whichData)
            {
                // With no connector the result is an empty string.
                if (!m_initOK)
                {
                    return ("");
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cPROJECT;
                wps.m_data.anzStr = 1;
                wps.m_data.StringValue1 = whichData;
                wps.DoCommand();
                // The answer replaces the query text in `StringValue1`. Callers get back the
                // host's reply, not their own `whichData`.
                return (wps.m_data.StringValue1);
            }
            //
            // Zum Abfragen des Zentimeter-Faktors
            // (wie viele dwg-Einheiten sind in 1 cm)
            //
            public Double InputFaktor()
            {
                if (!m_initOK)
                {
                    // -1 marks that the connector did not initialize. Otherwise the factor is read
                    // from `DoubleValue1`.
                    return (-1);
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGETINPUTFAK;
                wps.m_data.anzStr = 0;
                wps.DoCommand();
                return (wps.m_data.DoubleValue1);
            }
            //
            // Zum Einstellen des Linien-Typ
            // (0 == durchgezogen)
            // (1 == gestrichelt)
            //
            public int LineType(int lt)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // The requested line type goes in `IntValue1`, and the host's reply comes back in
                // the same slot.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGSL_TYPE;
                wps.m_data.anzStr = 0;
                wps.m_data.IntValue1 = lt;
                wps.DoCommand();
                // All these setters return whatever the host leaves in IntValue1. The -1 above is
                // produced only locally.
                return (wps.m_data.IntValue1);
            }
            //
            // Zum Einstellen der Linien-Staerke
            //
            public int Weight(int wt)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // Same pattern as `LineType`, with the `cGSL_WEIGHT` action for line weight.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGSL_WEIGHT;
                wps.m_data.anzStr = 0;
                wps.m_data.IntValue1 = wt;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum Einstellen der Text-Staerke
            //
            public int TextWeight(int wt)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // Text weight uses the `cGST` group of actions, separate from the `cGSL` line
                // weight above.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGST_WEIGHT;
                wps.m_data.anzStr = 0;
                wps.m_data.IntValue1 = wt;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum Einstellen der Text-Ausrichtung
            //
            public int TextJustify(int val)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // The justification code is passed to the host as given. No range check is made
                // here.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGST_JUSTIFY;
                wps.m_data.anzStr = 0;
                wps.m_data.IntValue1 = val;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum Einstellen der Text-Hoehe
            //
            public int TextHeight(double val)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGST_HEIGHT;
                wps.m_data.anzStr = 0;
                // The input goes in DoubleValue1, but the result is read from IntValue1.
                wps.m_data.DoubleValue1 = val;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum Einstellen des Text-Faktors
            //
            public int TextFaktor(double val)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // Like `TextHeight`: the double input goes in `DoubleValue1` and the int result is
                // read from `IntValue1`.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGST_TEXTFAK;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = val;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum einstellen der Text-Drehung
            //
            public int TextRotation(double val)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // Rotation uses the same double-in, int-out layout as `TextHeight` and
                // `TextFaktor`.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGST_ROTATION;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = val;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum einstellen der Zeichenfarbe 
            //
            public int Color(int color)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // `cSETCOLOR` sets the drawing color. Text color is separate and goes through
                // `cGST_COLOR` in `TextColor`.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cSETCOLOR;
                wps.m_data.anzStr = 0;
                wps.m_data.IntValue1 = color;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Zum einstellen der Textfarbe 
            //
            public int TextColor(int color)
            {
                if (!m_initOK)
                {
                    return (-1);
                }
                // Only text takes this color, not lines or other geometry.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cGST_COLOR;
                wps.m_data.anzStr = 0;
                wps.m_data.IntValue1 = color;
                wps.DoCommand();
                return (wps.m_data.IntValue1);
            }
            //
            // Layer einstellen
            //
            public int Layer(int levelnr, String layer)
            {
                // The 0 is always overwritten by `DoCommand` when the connector is up, and the
                // early return gives -1 otherwise.
                int result = 0;
                if (!m_initOK)
                {
                    return (- 1);
                }
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cSETLAYER;
                // One string is sent: the layer name in `StringValue1`, next to the level number
                // in `IntValue1`.
                wps.m_data.anzStr = 1;
                wps.m_data.IntValue1 = levelnr;
                wps.m_data.StringValue1 = layer;
                // Unlike the other setters, this returns the DoCommand result instead of IntValue1.
                result = wps.DoCommand();
                return (result);
            }
        }
        //
        // Draw-Interface
        //
        public class solrevoDraw
        {
            /// <summary>
            /// Each drawing method sends one geometry request. It returns the `DoCommand` status,
            /// or -1 when the connector did not initialize.
            /// </summary>
            public solrevoDraw()
            {
            }
            //
            // zeichnungs-Update starten
            //
            public void Redraw()
            {
                if (!m_initOK)
                {
                    return;
                }
                // Sends only the action, with no values and no result read back.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cRedraw;
                wps.m_data.anzStr = 0;
                wps.DoCommand();
            }
            //
            // Erzeugt eine Linie
            //
            public int Line(wpsPoint p1, wpsPoint p2)
            {
                int result = 0;
                if (!m_initOK)
                {
                    return (-1);
                }
                // Start point in `DoubleValue1`..3, end point in 4..6.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cLINE;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = p2.x;
                wps.m_data.DoubleValue5 = p2.y;
                wps.m_data.DoubleValue6 = p2.z;
                result = wps.DoCommand();
                return (result);
            }
            //
            // Erzeugt einen Text
            //
            public int Text(wpsPoint p1, String tx)
            {
                int result = 0;
                if (!m_initOK)
                {
                    return (-1);
                }
                // Only the insertion point and the string are sent. Height, color, rotation and
                // justification come from the current settings made through `solrevoSetting`.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cTEXT;
                wps.m_data.anzStr = 1;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.StringValue1 = tx;
                result = wps.DoCommand();
                return (result);
            }
            //
            // Erzeugt einen Kreis im Mittelpunkt p1 mit dem  Radius radius
            //
            public int Circle(wpsPoint p1, Double radius)
            {
                int result = 0;
                if (!m_initOK)
                {
                    return (-1);
                }
                // The center goes in `DoubleValue1`..3 and the radius in `DoubleValue4`.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cCIRCLE;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = radius;
                result = wps.DoCommand();
                return (result);
            }
            //
            // Erzeugt einen Kreis mit dem  Mittelpunkt p1
            // und den auf dem Kreis liegenden Punkten p2 und p3.
            //
            public int Circle(wpsPoint p1, wpsPoint p2, wpsPoint p3)
            {
                int result = 0;
                if (!m_initOK)
                {
                    return (-1);
                }
                wps.m_data.prognr = 0;
                // p1 is sent first in DoubleValue1..3, then p2 in 4..6 and p3 in 7..9. The order must
                // match what the host expects for cCIRCLEDD.
                wps.m_data.action = WPSCONST.cCIRCLEDD;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = p2.x;
                wps.m_data.DoubleValue5 = p2.y;
                wps.m_data.DoubleValue6 = p2.z;
                wps.m_data.DoubleValue7 = p3.x;
                wps.m_data.DoubleValue8 = p3.y;
                wps.m_data.DoubleValue9 = p3.z;
                result = wps.DoCommand();
                return (result);
            }
            //
            // Erzeugt einen Kreisbogen mit dem  Mittelpunkt p1,
            // und den Radius radius, anfwi ist der Startwinkel
            // endwi ist der Endwinkel
            //
            public int Arc(wpsPoint p1, Double radius, Double anfwi, Double endwi)
            {
                int result = 0;
                if (!m_initOK)
                {
                    return (-1);
                }
                // The center and radius use the same slots as the one-radius `Circle`. The start
                // and end angles follow in `DoubleValue5` and `DoubleValue6`.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cARC;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = radius;
                wps.m_data.DoubleValue5 = anfwi;
                wps.m_data.DoubleValue6 = endwi;
                result = wps.DoCommand();
                return (result);
            }
            //
            // Erzeugt einen Bogen, welcher von den Punkten 
            // p1 ueber den Punkt p2 zum Punkt p3 geht.
            //
            public int Arc(wpsPoint p1, wpsPoint p2, wpsPoint p3)
            {
                int result = 0;
                if (!m_initOK)
                {
                    return (-1);
                }
                // `cARCDD` takes three points in `DoubleValue1`..9: start p1, the point p2 the arc
                // passes through, and end p3. Swapping p2 and p3 would give a different arc.
                wps.m_data.prognr = 0;
                wps.m_data.action = WPSCONST.cARCDD;
                wps.m_data.anzStr = 0;
                wps.m_data.DoubleValue1 = p1.x;
                wps.m_data.DoubleValue2 = p1.y;
                wps.m_data.DoubleValue3 = p1.z;
                wps.m_data.DoubleValue4 = p2.x;
                wps.m_data.DoubleValue5 = p2.y;
                wps.m_data.DoubleValue6 = p2.z;
                wps.m_data.DoubleValue7 = p3.x;
                wps.m_data.DoubleValue8 = p3.y;
                wps.m_data.DoubleValue9 = p3.z;
                result = wps.DoCommand();
                return (result);
            }
        }
        //
        // COM-Interface
        //
        [Guid("93FB3A8F-4B06-446e-A435-5CCF78CEA5DC")]
        [ClassInterface(ClassInterfaceType.None)]
        [ProgId("solrevoWpsComCB.WpsCbFunc")]

        public class WpsCbFunc : _WpsCbFunc
        {
            /// <summary>
            /// Registration cookie from `RegisterActiveObject`. 0 means nothing is registered, and
            /// `Dispose` depends on that.
            /// </summary>
            private int m_dwRegister = 0;

            private class Ole32
            {
                /// <summary>
                /// Bindings to the OLE running object table calls. `RegisterActiveObject` publishes
                /// this object under its class id, and `RevokeActiveObject` removes it.
                /// </summary>
                [System.Runtime.InteropServices.DllImport("oleaut32.dll")]
                public static extern int RegisterActiveObject([MarshalAs(UnmanagedType.IUnknown)] object punk, ref Guid rclsid, uint dwFlags, out int pdwRegister);

                [System.Runtime.InteropServices.DllImport("oleaut32.dll")]
                public static extern int RevokeActiveObject(int dwRegister, IntPtr pvReserved);

                [System.Runtime.InteropServices.DllImport("Ole32.Dll")]
                public static extern int CreateBindCtx(int reserved, out UCOMIBindCtx bindCtx);
            }

            public delegate void solrevoResetFunc();

            /// <summary>
            /// Revokes the registration only while a cookie is held, then clears the cookie, so a
            /// second call does nothing.
            /// </summary>
            public void Dispose()
            {
                if (m_dwRegister != 0)
                    Ole32.RevokeActiveObject(m_dwRegister, IntPtr.Zero);
                m_dwRegister = 0;
            }

            public WpsCbFunc()
            {
                // For a type with a `Guid` attribute, `GenerateGuidForType` returns that
                // attribute's value, so the object is published under the class's declared id.
                System.Guid classID = System.Runtime.InteropServices.Marshal.GenerateGuidForType(typeof(WpsCbFunc));
                // Flag 0 is a strong registration. The running object table holds a reference
                // until `RevokeActiveObject` is called, which `Dispose` does for the previous
                // object when a new wrapper is constructed.
                Ole32.RegisterActiveObject(this, ref classID, 0, out m_dwRegister);
            }
            /// <summary>
            /// Called by the host when the user enters a point. It wraps the coordinates in a new
            /// `wpsPoint` and runs the delegate set by `StartGetPoint` or `StartDynamicPoint`.
            /// </summary>
            public int PointFunc(double x, double y, double z)
            {
                wpsPoint pt = new wpsPoint();
                pt.x = x;
                pt.y = y;
                pt.z = z;

                if (m_PointFuncRef != null)
                {
                    m_PointFuncRef(pt);
                }
                // 1 is returned even when no delegate is set, so the host never sees the
                // difference.
                return (1);
            }
            /// <summary>
            /// Runs `m_DynamicFuncRef`, which only `StartDynamicPoint` sets and `StartGetPoint`
            /// clears.
            /// </summary>
            public int DynamicFunc(double x, double y, double z)
            {
                wpsPoint pt = new wpsPoint();
                pt.x = x;
                pt.y = y;
                pt.z = z;

                if (m_DynamicFuncRef != null)
                {
                    m_DynamicFuncRef(pt);
                }
                return (1);
            }
            /// <summary>
            /// Runs the reset delegate when the host reports a reset. It does not clear any
            /// delegate, so a later point still reaches the old point handler.
            /// </summary>
            public int ResetFunc()
            {
                if (m_ResetFuncRef != null)
                {
                    m_ResetFuncRef();
                }
                
                return (1);
            }
            /// <summary>
            /// Only x is used. The cast truncates toward zero, so x = 129.9 reaches the delegate as
            /// 129, and y and z are ignored.
            /// </summary>
            public int CadCallBackFunc(double x, double y, double z)
            {
                if (m_CadCallBackFuncRef != null)
                {
                    m_CadCallBackFuncRef((int)(x));
                }
                return (1);
            }
        }
        /// <summary>
        /// Dispatch interface the host calls. An IDispatch caller that reaches members by number
        /// depends on DispIds 1 to 4 staying as they are.
        /// </summary>
        [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
        [Guid("E7CF0AED-8F9E-4a7a-8BDA-6D11348894C0")]
        public interface _WpsCbFunc
        {
            [DispId(1)]
            int PointFunc(Double x, Double y, Double z);
            [DispId(2)]
            int DynamicFunc(Double x, Double y, Double z);
            [DispId(3)]
            int ResetFunc();
            [DispId(4)]
            int CadCallBackFunc(Double x, Double y, Double z);
        }
    }
}
