/*
 * Defines a generic dictionary that writes and reads itself as XML, and a test record that turns
 * its settings into framed text commands. Each dictionary entry becomes an item element holding a
 * key element and a value element, and each key and value is serialized by XmlSerializer for its
 * type. TestData keeps its names in such a dictionary, with the primary name under key 0,
 * alongside flags, limits and float coefficients. GetPF3Commands chooses its output from
 * ChangeInDevice. Add or update yields PNT, WTN, WTB, WTP and SNT frames, delete yields one DTN
 * frame, and any other value yields an empty list. Ordering and equality of TestData depend only
 * on Number.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Collections.Generic;

namespace System.Collections.Generic
{
    /// <summary>
    /// When this type is serialized at top level, XmlRoot names the wrapping element "dictionary";
    /// ReadXml and WriteXml handle only what lies inside it.
    /// </summary>
    [XmlRoot("dictionary")]
    public class SerializableDictionary<TKey, TValue>
    : Dictionary<TKey, TValue>, IXmlSerializable
    {
        #region IXmlSerializable Members
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        /// <summary>
        /// Entries are added to whatever the dictionary already holds, so a key that repeats, or
        /// that is already present, makes Add throw ArgumentException partway through the read.
        /// </summary>
        public void ReadXml(System.Xml.XmlReader reader)
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(TKey));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(TValue));

            // The flag is read before Read() because afterwards it would describe the next node; a
            // self-closing wrapper has no end tag to consume, so the method returns with the
            // reader already past it.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();

            if (wasEmpty)
                return;

            // Each pass consumes one complete item, and the loop stops at the wrapper's end tag;
            // any element other than item makes ReadStartElement throw.
            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                reader.ReadStartElement("item");

                reader.ReadStartElement("key");
                // Deserialize consumes the nested serialized element, for example <int>5</int> for
                // an int key, leaving the reader on the closing key tag.
                TKey key = (TKey)keySerializer.Deserialize(reader);
                reader.ReadEndElement();

                reader.ReadStartElement("value");
                TValue value = (TValue)valueSerializer.Deserialize(reader);
                reader.ReadEndElement();

                this.Add(key, value);
                // Closes the item element; MoveToContent then skips whitespace so the loop test
                // sees either the next item or the wrapper's end tag.
                reader.ReadEndElement();
                reader.MoveToContent();
            }
            // Consumes the wrapper's end tag, which leaves the reader on the node after the
            // dictionary for the caller.
            reader.ReadEndElement();
        }

         /// <summary>
         /// Writes only item elements, in the order Keys enumerates them; the wrapping element is
         /// written by the caller.
         /// </summary>
         public void WriteXml(System.Xml.XmlWriter writer)
        {
            // Any exception during writing is passed on to the caller, since the written XML
            // may be partial.
            try
            {
                XmlSerializer keySerializer = new XmlSerializer(typeof(TKey));
                XmlSerializer valueSerializer = new XmlSerializer(typeof(TValue));

                foreach (TKey key in this.Keys)
                {
                    writer.WriteStartElement("item");

                    writer.WriteStartElement("key");
                    keySerializer.Serialize(writer, key);
                    writer.WriteEndElement();

                    writer.WriteStartElement("value");
                    TValue value = this[key];
                    valueSerializer.Serialize(writer, value);
                    writer.WriteEndElement();

                    writer.WriteEndElement();
                }
            }
            catch (Exception e)
            {
                var dummy = e.Message;
                throw;
            }
        }
        #endregion
    }
}
namespace Pf3Objects
{
    /// <summary>
    /// Binary serialization stores the fields, but _isInDevice is excluded, so it comes back false
    /// after deserialization.
    /// </summary>
    [Serializable]
    public class TestData : IComparable<TestData>, IEquatable<TestData>
    {
        /// <summary>
        /// Key 0 holds the name used by ToString and PNT; every key with a non-blank name is also
        /// sent in its own WTN frame.
        /// </summary>
        SerializableDictionary<int, String> _Testname;
        [NonSerialized]
        bool _isInDevice;
        private int _blockType;
        private int _Number;
        private int _UnitIndx;
        private bool _isActive;
        private bool _isLocale;
        private bool _needZero;
        private bool _use2080;
        private int _Reaktionszeit;
        private int _Revision;
        private int _Led;
        private float _minVal;
        private float _maxVal;
        private int _Stellen;
        private float _E0;
        private float _X4;
        private float _X3;
        private float _X2;
        private float _X1;
        private float _X0;
        private float _Xln;
        private bool _noOneTimeZero;
        private bool _noCalcSwitch;
        private int _FollowingTestNumber;
        private bool _ShowInMenue;
        /// <summary>
        /// Stays -1 until set and is sent unchanged as a WTB field.
        /// </summary>
        private int _offsetIndx = -1;
        /// <summary>
        /// With none, GetPF3Commands returns an empty list.
        /// </summary>
        private eTestChangeTypes _changeInDevice = eTestChangeTypes.none;
        /// <summary>
        /// Starts at 1 and is sent as the last field of PNT.
        /// </summary>
        private int _Major = 1;

        /// <summary>
        /// Sets the defaults: X1 is 1 and the other coefficients are 0, the following test number
        /// is -1, and _use2080 stays false, so WTP sends 2 for it.
        /// </summary>
        public TestData(String Testname0)
        {
            _Testname = new SerializableDictionary<int, string>();
            _Testname.Add(0, Testname0);
            _Number = 0;
            _UnitIndx = 0;
            _isActive = true;
            _isLocale = false;
            _needZero = false;
            _Reaktionszeit = 0;
            _Revision = 0;
            _Led = 1;
            _minVal = 0;
            _maxVal = 3;
            _Stellen = 3;
            _E0 = 0;
            _X4 = 0;
            _X3 = 0;
            _X2 = 0;
            _X1 = 1;
            _X0 = 0;
            _Xln = 0;
            _blockType = 0;
            _noOneTimeZero = false;
            _noCalcSwitch = false;
            _FollowingTestNumber = -1;
            _ShowInMenue = true;
        }

        /// <summary>
        /// Uses the same defaults with an empty name under key 0; _Revision keeps the int default
        /// of 0.
        /// </summary>
        public TestData()
        {
            _Testname = new SerializableDictionary<int, string>();
            _Testname.Add(0, "");
            _Number = 0;
            _UnitIndx = 0;
            _isActive = true;
            _isLocale = false;
            _needZero = false;
            _Reaktionszeit = 0;
            _Led = 1;
            _minVal = 0;
            _maxVal = 3;
            _Stellen = 3;
            _E0 = 0;
            _X4 = 0;
            _X3 = 0;
            _X2 = 0;
            _X1 = 1;
            _X0 = 0;
            _Xln = 0;
            _blockType = 0;
            _noOneTimeZero = false;
            _noCalcSwitch = false;
            _FollowingTestNumber = -1;
            _ShowInMenue = true;
        }

        public int Major
        {
            get { return _Major; }
            set { _Major = value; }
        }

        public bool IsInDevice
        {
            get { return _isInDevice; }
            set { _isInDevice = value; }
        }

        public eTestChangeTypes ChangeInDevice
        {
            get { return _changeInDevice; }
            set { _changeInDevice = value; }
        }


        /// <summary>
        /// The comparison before assigning has no other effect, so setting an equal value changes
        /// nothing.
        /// </summary>
        public int BlockType
        {
            get { return _blockType; }
            set
            {
                if (_blockType != value)
                {
                    _blockType = value;
                }
            }
        }

        public int Number
        {
            get { return _Number; }
            set
            {
                if (_Number != value)
                {
                    _Number = value;
                }
            }
        }

        public int UnitIndx
        {
            get { return _UnitIndx; }
            set
            {
                if (_UnitIndx != value)
                {
                    _UnitIndx = value;
                }
            }
        }

        public bool IsActive
        {
            get { return _isActive; }
            set { _isActive = value; }
        }

        public bool IsLocale
        {
            get { return _isLocale; }
            set { _isLocale = value; }
        }

        public bool NeedZero
        {
            get { return _needZero; }
            set { _needZero = value; }
        }

        public int Reaktionszeit
        {
            get { return _Reaktionszeit; }
            set { _Reaktionszeit = value; }
        }

        public int Revision
        {
            get { return _Revision; }
            set { _Revision = value; }
        }

        public int OffsetIndx
        {
            get { return _offsetIndx; }
            set { _offsetIndx = value; }
        }

        public int Led
        {
            get { return _Led; }
            set { _Led = value; }
        }

        public float MinVal
        {
            get { return _minVal; }
            set { _minVal = value; }
        }

        public float MaxVal
        {
            get { return _maxVal; }
            set { _maxVal = value; }
        }

        public bool Use2080
        {
            get { return _use2080; }
            set { _use2080 = value; }
        }

        public int Stellen
        {
            get { return _Stellen; }
            set { _Stellen = value; }
        }

        public float E0
        {
            get { return _E0; }
            set { _E0 = value; }
        }

        public float X4
        {
            get { return _X4; }
            set { _X4 = value; }
        }

        public float X3
        {
            get { return _X3; }
            set { _X3 = value; }
        }

        public float X2
        {
            get { return _X2; }
            set { _X2 = value; }
        }

        public float X1
        {
            get { return _X1; }
            set { _X1 = value; }
        }

        public float X0
        {
            get { return _X0; }
            set { _X0 = value; }
        }

        public float Xln
        {
            get { return _Xln; }
            set { _Xln = value; }
        }

        public bool NoOneTimeZero
        {
            get { return _noOneTimeZero; }
            set { _noOneTimeZero = value; }
        }

        public bool NoCalcSwitch
        {
            get { return _noCalcSwitch; }
            set { _noCalcSwitch = value; }
        }

        /// <summary>
        /// Defaults to -1 and is sent in WTB right after the NoCalcSwitch flag.
        /// </summary>
        public int FolowingTestNumber
        {
            get { return _FollowingTestNumber; }
            set { _FollowingTestNumber = value; }
        }

        public bool ShowInMenue
        {
            get { return _ShowInMenue; }
            set { _ShowInMenue = value; }
        }

        /// <summary>
        /// A replacement dictionary needs key 0, because ToString and GetPF3Commands index it
        /// directly and throw KeyNotFoundException without it.
        /// </summary>
        public SerializableDictionary<int, String> Testnames
        {
            get { return _Testname; }
            set { _Testname = value; }
        }

        public override string ToString()
        {
            return _Testname[0];
        }


        /// <summary>
        /// Builds the same frame as the delete branch of GetPF3Commands; Number 12 gives STX +
        /// "DTN;12" + ETX.
        /// </summary>
        public string GetPF3DeleteCommand()
        {
            string STX, ETX;
            STX = Convert.ToChar(0x02).ToString();
            ETX = Convert.ToChar(0x03).ToString();
            return STX + "DTN;" + _Number.ToString() + ETX;
        }

        /// <summary>
        /// Every command is framed by STX (0x02) and ETX (0x03), and its fields are separated by
        /// ';'.
        /// </summary>
        public List<string> GetPF3Commands()
        {
            string STX,ETX;
            List<string> l = new List<string>();

            STX = Convert.ToChar(0x02).ToString();
            ETX = Convert.ToChar(0x03).ToString();

            if ((_changeInDevice == eTestChangeTypes.add) || (_changeInDevice == eTestChangeTypes.update))
            {
                string S1 = STX + "PNT;";
                S1 += _Number.ToString() + ";";
                // PNT carries the trimmed key-0 name without the escaping that WTN applies.
                S1 += _Testname[0].Trim() + ";";
                S1 += _Major.ToString() + ETX;
                l.Add(S1);

                
                // Keys are visited in dictionary enumeration order, key 0 included; names that are
                // empty or only whitespace are skipped.
                foreach (int i in _Testname.Keys)
                {
                    if (_Testname[i].Trim() != "")
                    {

                        // '@' becomes control character 0x0E and '€' becomes 0x0F, so "a@b" is
                        // sent as "a", 0x0E, "b".
                        var escapedName = _Testname[i].Trim().Replace("@", ((char)0x0E).ToString()).Replace("€", ((char)0x0F).ToString());
                        string S1a = STX + "WTN;";
                        S1a += _Number.ToString() + ";";
                        S1a += i.ToString() + ";";
                        S1a += escapedName + ETX;
                        l.Add(S1a);
                    }
                }

                string S2 = STX + "WTB;";
                S2 += _Number.ToString() + ";";
                S2 += _UnitIndx.ToString() + ";";
                // Flags are sent as 1 or 0; the last field, ShowInMenue, has no ';' after it
                // because ETX follows directly.
                if (_isActive) S2 += "1;"; else S2 += "0;";
                if (_isLocale) S2 += "1;"; else S2 += "0;";
                if (_needZero) S2 += "1;"; else S2 += "0;";
                S2 += _Reaktionszeit.ToString() + ";";
                S2 += _Revision.ToString() + ";";
                S2 += _offsetIndx.ToString() + ";";
                if (_noOneTimeZero) S2 += "1;"; else S2 += "0;";
                if (_noCalcSwitch) S2 += "1;"; else S2 += "0;";
                S2 += _FollowingTestNumber.ToString() + ";";
                if (_ShowInMenue) S2 += "1"; else S2 += "0";
                S2 += ETX;
                l.Add(S2);

                string S3 = STX + "WTP;";
                S3 += _Number.ToString() + ";";
                S3 += _Led.ToString() + ";";
                // "0.00000" formats with the current culture, so any comma is replaced to force a
                // '.' separator; 2.5 under a comma culture gives "2,50000" and is sent as
                // "2.50000".
                S3 += _minVal.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _maxVal.ToString("0.00000").Replace(",", ".") + ";";
                // Use2080 is sent as 1 when true and 2 when false, not as 1 or 0 like the WTB
                // flags.
                if (_use2080) S3 += "1;"; else S3 += "2;";
                S3 += _Stellen.ToString() + ";";
                S3 += _E0.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _X4.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _X3.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _X2.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _X1.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _X0.ToString("0.00000").Replace(",", ".") + ";";
                S3 += _Xln.ToString("0.00000").Replace(",", ".") + ETX;
                l.Add(S3);

                // SNT closes the add/update sequence and carries only the test number.
                string S4 = STX + "SNT;";
                S4 += _Number.ToString() + ETX;
                l.Add(S4);
            }
            // Delete produces only DTN; none, changePosition, newList, newUnit and newDataList
            // produce nothing.
            if (_changeInDevice == eTestChangeTypes.delete)
            {
                string s5 = STX + "DTN;";
                s5 += _Number.ToString() + ETX;
                l.Add(s5);
            }

            return l;
        }

        /// <summary>
        /// Sorts in descending Number order: this 3 against other 5 returns 1, so List.Sort puts 5
        /// before 3. A null other throws NullReferenceException.
        /// </summary>
        public int CompareTo(TestData other)
        {
            if (this.Number < other.Number)
                return 1;
            if (this.Number == other.Number)
                return 0;
            return -1;
        }
        /// <summary>
        /// Two records are equal when their Numbers match, whatever their other fields hold; a null
        /// other throws NullReferenceException.
        /// </summary>
        public bool Equals(TestData other)
        {
            if (this.Number == other.Number)
                return true;
            return false;
        }
    }

    /// <summary>
    /// Only add, update, delete and none change what GetPF3Commands produces.
    /// </summary>
    public enum eTestChangeTypes
    {
        delete = 0,
        add = 1,
        changePosition = 2,
        newList = 3,
        newUnit = 4,
        newDataList = 5,
        none = 6,
        update = 7
    }

}
