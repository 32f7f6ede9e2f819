// Stand-in for the scale maker's SDK (namespace elsdk): the PLU table that BriraFen fills and sends.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;

namespace elsdk
{
    public class TPLU : TInterfaceBase
    {
        public int lfCode;
        public string code;
        public string barcode;
        public int dept;
        public int group;
        public string name1;
        public string name2;
        public double price;
        public double orgprice;
        public int pricetype;
        public int barcode1;
        public int barcode2;
        public int packagedate;
        public int vailddate;
        public int saledate;
        public int label1;
        public int label2;
        public int unitweight;
        public int Overprice;
        public int Ingredients;
        public int OtherMsg;
        public int Tracemsg;
        public int Discount;
        public double tareweight;
        public double icetbl;
        public int tax1;
        public int tax2;
        public int tax3;
        public int tax4;
        public double limtMaxPrice;
        public int OverDiscountCheck;
        public double FixWeight;
        public int tareidx;
        public int tarechk;
        public double FixPrice;

        static readonly FieldInfo[] RecordFields = typeof(TPLU).GetFields(BindingFlags.Public | BindingFlags.Instance | BindingFlags.DeclaredOnly);
        readonly List<string> records = new List<string>();
        bool recordOpen;

        /// <summary>Drops the PLU records only; the device settings stay.</summary>
        public new void Clear()
        {
            records.Clear();
            recordOpen = false;
        }

        /// <summary>Starts a new record; the field assignments that follow fill it.</summary>
        public void Add()
        {
            CloseRecord();
            foreach (FieldInfo field in RecordFields)
                field.SetValue(this, field.FieldType.IsValueType ? Activator.CreateInstance(field.FieldType) : null);
            recordOpen = true;
        }

        /// <summary>Replaces the scale's PLUs with the records.</summary>
        public bool Write()
        {
            CloseRecord();
            return Send("replace", records);
        }

        /// <summary>Sends the records as an incremental update.</summary>
        public bool UpDate()
        {
            CloseRecord();
            return Send("update", records);
        }

        void CloseRecord()
        {
            if (recordOpen)
                records.Add(string.Join("\t", RecordFields.Select(f => f.Name + "=" + Convert.ToString(f.GetValue(this), CultureInfo.InvariantCulture))));
            recordOpen = false;
        }
    }
}
