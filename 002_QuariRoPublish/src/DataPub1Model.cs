using System;

namespace QuariRo.Publish
{
    public class DataPub1Model
    {
        /// <summary>
        /// Optional: this is the entry identifier if your system generates one. It will have no impact on the receiving system but will
        /// be returned if present.
        /// </summary>
        public int Id { get; set; }

        /// <summary>
        /// Required: Your unique account identifier supplied by QuariRo.
        /// </summary>
        public string Account { get; set; } 

        /// <summary>
        /// Required: Your unique license key supplied by QuariRo.
        /// </summary>
        public string License { get; set; }

        /// <summary>
        /// Required: QuariRo assigned Data Type Identifier.
        /// </summary>
        public string DataTypeId { get; set; } 

        /// <summary>
        /// Required: QuariRo assigned data subtype.
        /// </summary>
        public string DataSubTypeId { get; set; } 

        /// <summary>
        /// Required: Device Identifier. Devices can be registered with QuariRo.
        /// </summary>
        public string DeviceId { get; set; } 

        /// <summary>
        /// Optional: If you are working with a device you may also want to tracked it's device version.
        /// </summary>
        public string DeviceVer { get; set; } 

        /// <summary>
        /// Required: Your date/time of when the data was sent or published.
        /// </summary>
        public DateTime SentDt { get; set; }

        /// <summary>
        /// Optional: Your date/time of when the data was read or created. 
        /// </summary>
        public DateTime EntryDt { get; set; }

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s1 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s2 { get; set; }

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s3 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s4 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s5 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s6 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s7 { get; set; }
        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s8 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s9 { get; set; } 

        /// <summary>
        /// Optional: string value.
        /// </summary>
        public string s10 { get; set; } 

        /// <summary>
        /// Optional: integer value.
        /// </summary>
        public int i1 { get; set; }

        /// <summary>
        /// Optional: integer value.
        /// </summary>
        public int i2 { get; set; }

        /// <summary>
        /// Optional: integer value.
        /// </summary>
        public int i3 { get; set; }

        /// <summary>
        /// Optional: integer value.
        /// </summary>
        public int i4 { get; set; }

        /// <summary>
        /// Optional: integer value.
        /// </summary>
        public int i5 { get; set; }

        /// <summary>
        /// Optional: double value.
        /// </summary>
        public double r1 { get; set; }

        /// <summary>
        /// Optional: double value.
        /// </summary>
        public double r2 { get; set; }

        /// <summary>
        /// Optional: double value.
        /// </summary>
        public double r3 { get; set; }

        /// <summary>
        /// Optional: double value.
        /// </summary>
        public double r4 { get; set; }

        /// <summary>
        /// Optional: double value.
        /// </summary>
        public double r5 { get; set; }

        /// <summary>
        /// Optional: datetime value.
        /// </summary>
        public DateTime d1 { get; set; }

        /// <summary>
        /// Optional: datetime value.
        /// </summary>
        public DateTime d2 { get; set; }

        /// <summary>
        /// Optional: datetime value.
        /// </summary>
        public DateTime d3 { get; set; }

        /// <summary>
        /// Optional: datetime value.
        /// </summary>
        public DateTime d4 { get; set; }

        /// <summary>
        /// Optional: datetime value.
        /// </summary>
        public DateTime d5 { get; set; }
    }

}
