// Stand-in for the metadata editor of Windows Media's WMVCore.dll (not to be had here); libWMVCore.so's
// WMCreateEditor hands it to WMVLibrary. Attributes are held by index and saved through TagLibSharp's ASF
// objects; the markers (ASF Marker Object, which TagLibSharp lacks) are read and written here.
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using TagLib.Asf;
using WMVLibrary;
using Guid = System.Guid;
using T = WMVLibrary.WMT_ATTR_DATATYPE;

namespace WMVCore
{
    class Editor : IWMMetadataEditor2, IWMHeaderInfo3
    {
        static readonly Guid MarkerId = new Guid("F487CD01-A951-11CF-8EE6-00C00C205365");
        static readonly string[] Described = { "Title", "Author", "Copyright", "Description", "Rating" };
        static readonly T[] Types = { T.WMT_TYPE_STRING, T.WMT_TYPE_BINARY, T.WMT_TYPE_BOOL, T.WMT_TYPE_DWORD, T.WMT_TYPE_QWORD, T.WMT_TYPE_WORD, T.WMT_TYPE_GUID };
        TagLib.Asf.File file;
        HeaderObject header;
        FilePropertiesObject props;
        ulong preroll;
        bool changed;
        List<Tuple<string, T, byte[]>> attrs;
        List<Tuple<string, ulong>> markers;
        readonly List<IntPtr> memory = new List<IntPtr>();

        static IntPtr Create() => Marshal.GetComInterfaceForObject(new Editor(), typeof(IWMMetadataEditor2));

        class Blob : TagLib.Asf.Object
        {
            readonly TagLib.ByteVector data;
            public Blob(Guid id, byte[] d) : base(id) { data = d; }
            public override TagLib.ByteVector Render() => Render(data);
        }

        public void Open(string name)
        {
            try
            {
                file = new TagLib.Asf.File(name, TagLib.ReadStyle.None);
                file.Mode = TagLib.File.AccessMode.Read;
                header = new HeaderObject(file, 0);
                file.Mode = TagLib.File.AccessMode.Closed;
                props = header.Children.OfType<FilePropertiesObject>().First();
            }
            catch (Exception e)
            {
                throw new COMException(e.Message, e is IOException || e is UnauthorizedAccessException ? unchecked((int)0xC00D001D) : unchecked((int)0xC00D002F));
            }
            preroll = props.Preroll * 10000;
            var tag = new Tag(header);
            var cd = tag.ContentDescriptionObject;
            var values = new[] { cd.Title, cd.Author, cd.Copyright, cd.Description, cd.Rating };
            attrs = new List<Tuple<string, T, byte[]>> { Tuple.Create("Duration", T.WMT_TYPE_QWORD, BitConverter.GetBytes(props.PlayDuration.Ticks - (long)preroll)) };
            for (int i = 0; i < values.Length; i++)
                if (!string.IsNullOrEmpty(values[i])) attrs.Add(Tuple.Create(Described[i], T.WMT_TYPE_STRING, Encoding.Unicode.GetBytes(values[i] + "\0")));
            foreach (var d in tag.ExtendedContentDescriptionObject)
            {
                var r = d.Render().Data;
                attrs.Add(Tuple.Create(d.Name, Types[(int)d.Type], r.Skip(6 + BitConverter.ToUInt16(r, 0)).ToArray()));
            }
            foreach (var d in tag.MetadataLibraryObject.Where(d => d.StreamNumber == 0))
            {
                var r = d.Render().Data;
                attrs.Add(Tuple.Create(d.Name, Types[(int)d.Type], r.Skip(12 + BitConverter.ToUInt16(r, 4)).ToArray()));
            }
            markers = new List<Tuple<string, ulong>>();
            var m = header.Children.OfType<UnknownObject>().FirstOrDefault(o => o.Guid == MarkerId);
            if (m == null) return;
            var br = new BinaryReader(new MemoryStream(m.Data.Data));
            br.ReadBytes(16);
            int count = br.ReadInt32();
            br.ReadUInt16();
            br.ReadBytes(br.ReadUInt16());
            while (count-- > 0)
            {
                br.ReadInt64();
                ulong time = br.ReadUInt64() - preroll;
                br.ReadBytes(10);
                markers.Add(Tuple.Create(Encoding.Unicode.GetString(br.ReadBytes(br.ReadInt32() * 2)).TrimEnd('\0'), time));
            }
        }

        public void Close()
        {
            memory.ForEach(Marshal.FreeHGlobal);
            memory.Clear();
            file = null;
            changed = false;
        }

        public void Flush()
        {
            if (changed)
            {
                string S(string n) => attrs.Where(a => a.Item1 == n).Select(a => (string)Value(a)).FirstOrDefault();
                header.AddUniqueObject(new ContentDescriptionObject { Title = S("Title"), Author = S("Author"), Copyright = S("Copyright"), Description = S("Description"), Rating = S("Rating") });
                var ext = new ExtendedContentDescriptionObject();
                var lib = new Tag(header).MetadataLibraryObject;
                foreach (var d in lib.Where(d => d.StreamNumber == 0).ToList())
                    lib.RemoveRecords(d.LanguageListIndex, 0, d.Name);
                foreach (var a in attrs.Where(a => a.Item1 != "Duration" && !Described.Contains(a.Item1)))
                {
                    if (a.Item2 == T.WMT_TYPE_GUID || a.Item3.Length > ushort.MaxValue)
                        lib.AddRecord((DescriptionRecord)Activator.CreateInstance(typeof(DescriptionRecord), (ushort)0, (ushort)0, a.Item1, Value(a)));
                    else
                        ext.AddDescriptor((ContentDescriptor)Activator.CreateInstance(typeof(ContentDescriptor), a.Item1, Value(a)));
                }
                header.AddUniqueObject(ext);
                header.Extension.AddUniqueObject(lib);
                if (markers.Count > 0 || header.Children.Any(o => o.Guid == MarkerId))
                {
                    var s = new MemoryStream();
                    var w = new BinaryWriter(s);
                    w.Write(new Guid("4CFEDB20-75F6-11CF-9C0F-00A0C90349CB").ToByteArray());
                    w.Write(markers.Count);
                    w.Write(0);
                    foreach (var mk in markers)
                    {
                        var d = Encoding.Unicode.GetBytes(mk.Item1 + "\0");
                        w.Write(0L);
                        w.Write(mk.Item2 + preroll);
                        w.Write((ushort)(12 + d.Length));
                        w.Write(0L);
                        w.Write(d.Length / 2);
                        w.Write(d);
                    }
                    header.AddUniqueObject(new Blob(MarkerId, s.ToArray()));
                }
                var fp = props.Render().Data.Skip(24).ToArray();
                try
                {
                    file.Mode = TagLib.File.AccessMode.Write;
                    BitConverter.GetBytes(file.Length + header.Render().Count - (long)header.OriginalSize).CopyTo(fp, 16);
                    header.AddUniqueObject(new Blob(props.Guid, fp));
                    file.Insert(header.Render(), 0, (long)header.OriginalSize);
                }
                finally
                {
                    file.Mode = TagLib.File.AccessMode.Closed;
                }
            }
            Close();
        }

        static object Value(Tuple<string, T, byte[]> a)
        {
            var v = a.Item3;
            switch (a.Item2)
            {
                case T.WMT_TYPE_DWORD: return BitConverter.ToUInt32(v, 0);
                case T.WMT_TYPE_STRING: return Encoding.Unicode.GetString(v).TrimEnd('\0');
                case T.WMT_TYPE_BOOL: return v.Any(b => b != 0);
                case T.WMT_TYPE_QWORD: return BitConverter.ToUInt64(v, 0);
                case T.WMT_TYPE_WORD: return BitConverter.ToUInt16(v, 0);
                case T.WMT_TYPE_GUID: return new Guid(v);
                default: return new TagLib.ByteVector(v);
            }
        }

        // WM/Picture is stored as type, length, MIME type, description, data; callers pass and get a WM_PICTURE.
        static IntPtr Ptr(byte[] v, int at) => new IntPtr(IntPtr.Size == 8 ? BitConverter.ToInt64(v, at) : BitConverter.ToInt32(v, at));

        static void Ptr(BinaryWriter w, IntPtr p) => w.Write(BitConverter.GetBytes(p.ToInt64()), 0, IntPtr.Size);

        static Tuple<string, T, byte[]> Attr(string name, T type, byte[] v, uint len)
        {
            v = v.Take((int)len).ToArray();
            if (name == "WM/Picture" && type == T.WMT_TYPE_BINARY)
            {
                int n = IntPtr.Size, dataLen = BitConverter.ToInt32(v, 2 * n + 1);
                var data = new byte[dataLen];
                Marshal.Copy(Ptr(v, 2 * n + 5), data, 0, dataLen);
                var s = new MemoryStream();
                var w = new BinaryWriter(s);
                w.Write(v[n]);
                w.Write(dataLen);
                w.Write(Encoding.Unicode.GetBytes(Marshal.PtrToStringUni(Ptr(v, 0)) + "\0" + Marshal.PtrToStringUni(Ptr(v, n + 1)) + "\0"));
                w.Write(data);
                v = s.ToArray();
            }
            if (type == T.WMT_TYPE_STRING) v = Encoding.Unicode.GetBytes(Encoding.Unicode.GetString(v).TrimEnd('\0') + "\0");
            return Tuple.Create(name, type, v);
        }

        /// <summary>
        /// The stream number is ignored in this stub, so every held attribute is counted; WMVCore
        /// counts only the attributes of the given stream, with 0 meaning the file-level ones.
        /// </summary>
        public void GetAttributeCountEx(ushort stream, out ushort count) => count = (ushort)attrs.Count;

        /// <summary>
        /// This stub ignores the stream number and always reports language 0; WMVCore looks the
        /// index up within the given stream and returns the attribute's own language index.
        /// </summary>
        public void GetAttributeByIndexEx(ushort stream, ushort index, StringBuilder name, ref ushort nameLen, out T type, out ushort lang, byte[] value, ref uint len)
        {
            var a = attrs[index];
            var v = a.Item3;
            if (a.Item1 == "WM/Picture" && a.Item2 == T.WMT_TYPE_BINARY)
            {
                var p = Marshal.AllocHGlobal(v.Length);
                memory.Add(p);
                Marshal.Copy(v, 0, p, v.Length);
                int dataLen = BitConverter.ToInt32(v, 1), desc = 5;
                while (BitConverter.ToUInt16(v, desc) != 0) desc += 2;
                var s = new MemoryStream();
                var w = new BinaryWriter(s);
                Ptr(w, p + 5);
                w.Write(v[0]);
                Ptr(w, p + desc + 2);
                w.Write(dataLen);
                Ptr(w, p + v.Length - dataLen);
                v = s.ToArray();
            }
            name?.Append(a.Item1);
            nameLen = (ushort)(a.Item1.Length + 1);
            type = a.Item2;
            lang = 0;
            if (value != null) Array.Copy(v, value, v.Length);
            len = (uint)v.Length;
        }

        /// <summary>
        /// The stream and language arguments are ignored in this stub, so the change always goes to
        /// the single file-level list; WMVCore applies it to the attribute in the given stream and
        /// records the given language.
        /// </summary>
        public void ModifyAttribute(ushort stream, ushort index, T type, ushort lang, byte[] value, uint len)
        {
            attrs[index] = Attr(attrs[index].Item1, type, value, len);
            changed = true;
        }

        /// <summary>
        /// This stub ignores the stream and language arguments, so every added attribute becomes
        /// file-level with language 0; WMVCore adds it to the given stream with the given language.
        /// </summary>
        public void AddAttribute(ushort stream, string name, ref ushort index, T type, ushort lang, byte[] value, uint len)
        {
            attrs.Add(Attr(name, type, value, len));
            index = (ushort)(attrs.Count - 1);
            changed = true;
        }

        public void DeleteAttribute(ushort stream, ushort index)
        {
            attrs.RemoveAt(index);
            changed = true;
        }

        public void GetMarkerCount(out ushort count) => count = (ushort)markers.Count;

        public void GetMarker(ushort index, StringBuilder name, ref ushort nameLen, out ulong time)
        {
            name?.Append(markers[index].Item1);
            nameLen = (ushort)(markers[index].Item1.Length + 1);
            time = markers[index].Item2;
        }

        public void AddMarker(string name, ulong time)
        {
            markers.Add(Tuple.Create(name, time));
            changed = true;
        }

        public void RemoveMarker(ushort index)
        {
            markers.RemoveAt(index);
            changed = true;
        }

        /// <summary>
        /// In this stub this member and every member below throw NotImplementedException, unlike
        /// WMVCore's metadata editor, which implements them.
        /// </summary>
        public void OpenEx(string name, uint access, uint share) => throw new NotImplementedException();
        public void GetAttributeCount(ushort stream, out ushort count) => throw new NotImplementedException();
        public void GetAttributeByIndex(ushort index, ref ushort stream, StringBuilder name, ref ushort nameLen, out T type, byte[] value, ref ushort len) => throw new NotImplementedException();
        public ulong GetAttributeByName(ref ushort stream, string name, out T type, byte[] value, ref ushort len) => throw new NotImplementedException();
        public ulong SetAttribute(ushort stream, string name, T type, byte[] value, ushort len) => throw new NotImplementedException();
        public void GetScriptCount(out ushort count) => throw new NotImplementedException();
        public void GetScript(ushort index, StringBuilder type, ref ushort typeLen, StringBuilder command, ref ushort commandLen, out ulong time) => throw new NotImplementedException();
        public void AddScript(StringBuilder type, StringBuilder command, ulong time) => throw new NotImplementedException();
        public void RemoveScript(ushort index) => throw new NotImplementedException();
        public void GetCodecInfoCount(out ushort count) => throw new NotImplementedException();
        public void GetCodecInfo(ushort index, ref ushort nameLen, StringBuilder name, ref ushort descLen, StringBuilder desc, out WMT_CODEC_INFO_TYPE type, ref ushort infoLen, byte[] info) => throw new NotImplementedException();
        public void GetAttributeIndices(ushort stream, StringBuilder name, ushort lang, ushort[] indices, ref ulong count) => throw new NotImplementedException();
        public void AddCodecInfo(StringBuilder name, StringBuilder desc, WMT_CODEC_INFO_TYPE type, byte[] info) => throw new NotImplementedException();
    }
}
