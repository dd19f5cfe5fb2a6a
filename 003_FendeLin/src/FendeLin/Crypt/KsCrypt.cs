/*
 * Encrypts and decrypts files, byte arrays and strings with AES, and defines a container format
 * that holds an encrypted copy of a file together with its name, timestamps and a note. A
 * container starts with a 1024-byte block: the version marker, a four-digit offset and zero
 * padding, then, at that offset, the encrypted metadata as IV plus ciphertext. The file body
 * follows, encrypted with the same key and that same IV. EncryptToKsCryptFile writes this layout,
 * GetStoredFileName reads the block back, and DecryptFromKsCryptFile uses the IV from that block
 * to stream the body out under the stored name. Every key passes through ResizeKey to fit the AES
 * key size, and both file operations report through the Begin, Progress, End and Cancel events,
 * whose handlers may set Cancel.
 */
using FendeLin;
using System;
using System.Security.Cryptography;
using System.IO;

namespace FendeLin.Crypt
{
    public class KsCrypt
    {
        /// <summary>暗号化ファイル形式のバージョンを示す文字列です。</summary>
        private const string EncryptVersion = "KsCryptFile V60Y";

        /// <summary>進行状況の表示を行うためのデータを返す。</summary>
        public event ProgressEventHandler BeginCrypt;
        /// <summary>
        /// Raised after each 1024-byte chunk with the bytes still to go in FileLength; a handler
        /// that sets Cancel stops the loop before the next chunk.
        /// </summary>
        public event ProgressEventHandler ProgressCrypt;
        /// <summary>
        /// EndCrypt fires after a run that finished, and CancelCrypt fires instead when a Begin or
        /// Progress handler asked to cancel.
        /// </summary>
        public event EventHandler EndCrypt;
        public event EventHandler CancelCrypt;

        /// <summary>
        /// Each On helper raises its event only when a handler is attached, so the crypt methods
        /// also run with no subscribers.
        /// </summary>
        private void OnBeginCrypt(ProgressEventArgs e)
        {
            if (BeginCrypt != null) BeginCrypt(this, e);
        }

        private void OnProgressCrypt(ProgressEventArgs e)
        {
            if (ProgressCrypt != null) ProgressCrypt(this, e);
        }

        private void OnEndCrypt()
        {
            if (EndCrypt != null) EndCrypt(this);
        }

        private void OnCancelCrypt()
        {
            if (CancelCrypt != null) CancelCrypt(this);
        }

        /// <summary>暗号化されたファイルに格納されているファイル名、作成日時、最終アクセス日時、最終更新日時、
        /// 付加メモを取得します。</summary>
        public StoredFileInfo GetStoredFileName(string cryptFileFullName, byte[] bytesKey)
        {
            // Callers of the public overload don't need the IV, so a scratch buffer receives it
            // and is then dropped.
            byte[] returnIV = new byte[16];
            return GetStoredFileName(cryptFileFullName, bytesKey, ref returnIV);
        }

        /// <summary>
        /// Reports problems through FileName instead of throwing: "*InValidPassWord" for a null
        /// key, empty decrypted text or metadata without the marker, and "*NotCryptFile" when the
        /// plain marker at offset 0 is missing. On success returnIV holds the IV stored in front of
        /// the encrypted metadata, which DecryptFromKsCryptFile reuses for the body.
        /// </summary>
        private StoredFileInfo GetStoredFileName(string cryptFileFullName, byte[] bytesKey, ref byte[] returnIV)
        {
            StoredFileInfo retVal = new StoredFileInfo();
            if (bytesKey == null)
            {
                retVal.FileName = "*InValidPassWord";
                return retVal;
            }

            byte[] tmpBytes;
            BinaryReader br = new BinaryReader(new FileStream(cryptFileFullName, FileMode.Open, FileAccess.Read));
            // A file shorter than the marker yields a short array, and the index error in the
            // check below is caught and reported as "*NotCryptFile".
            byte[] bytes = br.ReadBytes(1024);
            br.Close();
            br.Dispose();
            try
            {
                byte[] versionBytes = KsFunc.ToBytes(EncryptVersion);
                for (int i = 0; i < versionBytes.Length; i++)
                {
                    if (bytes[i] != versionBytes[i])
                    {
                        retVal.FileName = "*NotCryptFile";
                        return retVal;
                    }
                }
            }
            catch (Exception)
            {
                retVal.FileName = "*NotCryptFile";
                return retVal;
            }

            // strLen is the last index of the marker plus four digits, and the digits give the
            // offset where the encrypted metadata starts. For example, a header ending in 0912
            // means the metadata fills bytes 912 to 1023.
            int strLen = KsFunc.ToBytes($"{EncryptVersion}0000").GetUpperBound(0);
            tmpBytes = new byte[strLen + 1];
            for (int i = 0; i <= strLen; i++)
            {
                tmpBytes[i] = bytes[i];
            }
            int cryptFileHeaderSize = int.Parse(KsFunc.FromBytes(tmpBytes).Substring(EncryptVersion.Length));
            // Everything from that offset to the end of the block is IV plus ciphertext, because
            // the writer padded the header so the two fill exactly 1024 bytes.
            tmpBytes = new byte[1024 - cryptFileHeaderSize];
            for (int i = cryptFileHeaderSize; i <= 1023; i++)
            {
                tmpBytes[i - cryptFileHeaderSize] = bytes[i];
            }

            returnIV = GetIvFromCryptBytes(tmpBytes);

            // The marker is repeated inside the encrypted metadata, so a wrong key that still
            // decrypts without error is caught by the StartsWith check below.
            string sTmp = KsFunc.FromBytes(Decrypt(tmpBytes, bytesKey));
            if (string.IsNullOrEmpty(sTmp))
            {
                retVal.FileName = "*InValidPassWord";
                return retVal;
            }

            if (sTmp.StartsWith(EncryptVersion))
            {
                sTmp = sTmp.Substring(EncryptVersion.Length);
                // The fields come back in the order EncryptToKsCryptFile joins them with tabs:
                // name, creation, last access, last write, note. The timestamps are 14-digit
                // yyyyMMddHHmmss text.
                var keys = KsFunc.GetElement(sTmp, '\t', "", true);
                retVal.FileName = keys[0];
                retVal.CreationTime = KsFunc.StringFromDateTime(keys[1]);
                retVal.LastAccessTime = KsFunc.StringFromDateTime(keys[2]);
                retVal.LastWriteTime = KsFunc.StringFromDateTime(keys[3]);
                retVal.Note = keys[4];
            }
            else
            {
                retVal.FileName = "*InValidPassWord";
            }
            return retVal;
        }

        /// <summary>暗号化されたファイルを解読し outputFolderName で指定されたフォルダへ出力する。</summary>
        public void DecryptFromKsCryptFile(string cryptFileFullName, string outputFolderName, byte[] bytesKey, bool overwrite = true)
        {
            // FileLength in the Begin event is the size of the whole container, header included.
            FileInfo fi = new FileInfo(cryptFileFullName);
            ProgressEventArgs pe = new ProgressEventArgs();
            pe.FileLength = fi.Length;
            pe.Cancel = false;
            OnBeginCrypt(pe);
            if (pe.Cancel)
            {
                OnCancelCrypt();
                return;
            }

            //ファイルの暗号化解読データをストリーム
            StoredFileInfo inf;
            byte[] iv = new byte[16];
            // The same call checks the key and supplies the body IV, so the body is read only
            // after the metadata decrypted correctly with this key.
            inf = GetStoredFileName(cryptFileFullName, bytesKey, ref iv);
            switch (inf.FileName)
            {
                case "*NotCryptFile":
                    throw new ApplicationException("サポートされてないファイル形式です。");
                case "":
                    throw new ApplicationException("サポートされてないファイル形式です。");
                case "*InValidPassWord":
                    throw new ApplicationException("パスワードが違います。");
            }
            // Path.GetFileName drops any directory part of the stored name, and the check rejects
            // names that are empty or only "." or "..". As a result the output is a file placed
            // directly inside outputFolderName.
            string storedFileName = Path.GetFileName(inf.FileName);
            if (storedFileName.Length == 0 || storedFileName == "." || storedFileName == "..")
            {
                throw new ApplicationException("サポートされてないファイル形式です。");
            }
            string outputFileFullName = KsFunc.AddDirectorySeparatorChar(outputFolderName) + storedFileName;
            // The countdown starts at the container size, which always exceeds the plaintext by
            // more than 1024 bytes, so every plaintext byte is reached. Once the decrypted stream
            // ends, ReadBytes returns fewer or no bytes. For example, a 3000-byte container reads
            // 1024, then 1024, then asks for 952.
            Int64 fileLen = fi.Length;
            FileStream fileStreamIn = new FileStream(cryptFileFullName, FileMode.Open, FileAccess.Read);
            // Skips the 1024-byte header block, because the encrypted body starts right after it.
            fileStreamIn.Position = 1024L;

            BinaryReader decryptReader = CreateDecryptBinaryReader(fileStreamIn, bytesKey, iv);

            // With overwrite false, KsFunc.CreateNewFileName supplies the target name instead of
            // the stored name being written over.
            if (overwrite == false) outputFileFullName = KsFunc.CreateNewFileName(outputFileFullName);
            BinaryWriter bw = new BinaryWriter(new FileStream(outputFileFullName, FileMode.Create, FileAccess.Write));

            do
            {
                if (fileLen < 1024L)
                {
                    bw.Write(decryptReader.ReadBytes(Convert.ToInt32(fileLen)));
                    break;
                }
                else { bw.Write(decryptReader.ReadBytes(1024)); }
                fileLen -= 1024L;
                pe.FileLength = fileLen;
                // Cancel is reset before every Progress event, so only a handler's answer for the
                // current chunk counts.
                pe.Cancel = false;
                OnProgressCrypt(pe);
            } while (pe.Cancel == false);

            // The writer is closed before the timestamps are set, so its final flush can't change
            // them afterwards.
            decryptReader.Close();
            bw.Close();
            decryptReader.Dispose();
            bw.Dispose();
            // The stored times are applied before the cancel check, so a cancelled run's partial
            // output also carries them.
            FileInfo fiOut = new FileInfo(outputFileFullName);
            fiOut.LastWriteTime = inf.LastWriteTime;
            fiOut.LastAccessTime = inf.LastAccessTime;
            fiOut.CreationTime = inf.CreationTime;
            if (pe.Cancel)
            {
                OnCancelCrypt();
                return;
            }
            OnEndCrypt();
        }

        /// <summary>
        /// Shared by the container path, which passes a stream already positioned at the body
        /// together with the IV from the metadata, and by the public overload below.
        /// </summary>
        private BinaryReader CreateDecryptBinaryReader(FileStream fileStream, byte[] key, byte[] iv)
        {
            Aes aes = Aes.Create();

            aes.BlockSize = 128;
            aes.KeySize = 256;
            // ResizeKey pads or truncates the key bytes to 32, the 256-bit size set just above.
            aes.Key = ResizeKey(key, aes.KeySize / 8);
            aes.IV = iv;

            var decryptor = aes.CreateDecryptor();
            return new BinaryReader(new CryptoStream(fileStream, decryptor, CryptoStreamMode.Read));
        }

        /// <summary>
        /// Reads files made by CreateEncryptBinaryWriter(string, byte[]): the first 16 bytes are
        /// the IV and the rest is ciphertext. Disposing the returned reader also closes the file.
        /// </summary>
        public BinaryReader CreateDecryptBinaryReader(string cryptFileFullName, byte[] key)
        {
            byte[] iv = new byte[16];
            FileStream fileStreamIn = new FileStream(cryptFileFullName, FileMode.Open, FileAccess.Read);
            fileStreamIn.Read(iv, 0, 16);
            fileStreamIn.Position = 16L;
            return CreateDecryptBinaryReader(fileStreamIn, key, iv);
        }

        /// <summary>暗号化されたファイルを解読するためのStreamReaderを作ります。</summary>
        public StreamReader CreateDecryptStreamReader(string cryptFileFullName, byte[] key)
        {
            // Same IV-then-ciphertext layout as the BinaryReader overload. StreamReader's default
            // UTF-8 decoding matches the default encoding of CreateEncryptStreamWriter.
            byte[] iv = new byte[16];
            FileStream fileStreamIn = new FileStream(cryptFileFullName, FileMode.Open, FileAccess.Read);
            fileStreamIn.Read(iv, 0, 16);

            Aes aes = Aes.Create();

            aes.BlockSize = 128;
            aes.KeySize = 256;
            aes.Key = ResizeKey(key, aes.KeySize / 8);
            aes.IV = iv;

            var decryptor = aes.CreateDecryptor();
            return new StreamReader(new CryptoStream(fileStreamIn, decryptor, CryptoStreamMode.Read));
        }

        /// <summary>inputFileFullName で指定したファイルを暗号化し cryptFileFullName で指定したファイルに保存する。</summary>
        public void EncryptToKsCryptFile(string inputFileFullName, string cryptFileFullName, byte[] bytesKey, string note = "")
        {
            // Tabs separate the metadata fields, so every tab in the note becomes a space, which
            // keeps the split in GetStoredFileName at five fields.
            note = note.Replace('\t', ' ');
            FileInfo fi = new FileInfo(inputFileFullName);
            // The times are local and stored as 14-digit text; DecryptFromKsCryptFile writes them
            // back onto the restored file.
            var creationTime = fi.CreationTime.ToString("yyyyMMddHHmmss");
            var lastAccessTime = fi.LastAccessTime.ToString("yyyyMMddHHmmss");
            var lastWriteTime = fi.LastWriteTime.ToString("yyyyMMddHHmmss");
            ProgressEventArgs pe = new ProgressEventArgs();
            pe.FileLength = fi.Length;
            pe.Cancel = false;
            OnBeginCrypt(pe);
            if (pe.Cancel)
            {
                OnCancelCrypt();
                return;
            }
            //暗号化したデータをファイル名にし、暗号化したファイル名をファイル先頭にストリーム
            byte[] bytesFileInfo0 = KsFunc.ToBytes(
                $"{EncryptVersion}{Path.GetFileName(inputFileFullName)}\t{creationTime}\t{lastAccessTime}\t{lastWriteTime}\t{note}"
                );
            // Encrypt returns a fresh random IV followed by the ciphertext. That IV is also used
            // for the body, so the container stores only one IV.
            byte[] bytesFileInfo = Encrypt(bytesFileInfo0, bytesKey);
            byte[] iv = GetIvFromCryptBytes(bytesFileInfo);

            // The metadata must leave room for the marker and its four digits inside the 1024-byte
            // block. For example, 112 bytes of metadata give an offset of 912 and a 912-byte
            // header made of the marker, "0912" and zero padding.
            if (bytesFileInfo.Length > 1024 - KsFunc.ToBytes($"{EncryptVersion}0000").Length)
                throw new ApplicationException("ファイル名または付加メモが長すぎます。");
            string readFileLenS = EncryptVersion + (1024 - bytesFileInfo.Length).ToString("0000");
            // ResizeKey zero-pads the header text to the computed length, so header plus metadata
            // is exactly 1024 bytes. The metadata is at least 32 bytes, so the offset never
            // exceeds 992 and four digits always suffice.
            byte[] headerBytes = ResizeKey(KsFunc.ToBytes(readFileLenS), 1024 - bytesFileInfo.Length);
            // WriteAllBytes creates or replaces the target before the body is appended.
            File.WriteAllBytes(cryptFileFullName, KsFunc.ConcatBytes(headerBytes, bytesFileInfo));
            Int64 fileLen = fi.Length;
            //ファイルにストリーム
            BinaryReader br = new BinaryReader(new FileStream(inputFileFullName, FileMode.Open, FileAccess.Read));

            // Appends after the header using the metadata IV, so DecryptFromKsCryptFile can
            // decrypt from offset 1024 with that same IV.
            BinaryWriter bw = CreateEncryptBinaryWriter(cryptFileFullName, bytesKey, iv, FileMode.Append);

            // Copies the input in 1024-byte chunks. For example, 2500 bytes give 1024, 1024, then
            // 452; when the size is a multiple of 1024, the last pass reads 0 bytes.
            do
            {
                if (fileLen < 1024L)
                {
                    bw.Write(br.ReadBytes(Convert.ToInt32(fileLen)));
                    break;
                }
                else { bw.Write(br.ReadBytes(1024)); }
                fileLen -= 1024L;
                pe.FileLength = fileLen;
                pe.Cancel = false;
                OnProgressCrypt(pe);
            } while (pe.Cancel == false);

            // Disposing the CryptoStream writer writes the final padded block. On cancel the
            // container therefore ends cleanly after the chunks written so far.
            bw.Close();
            br.Close();
            bw.Dispose();
            br.Dispose();

            if (pe.Cancel)
            {
                OnCancelCrypt();
                return;
            }
            OnEndCrypt();
        }

        /// <summary>
        /// Writes no IV of its own, because the container keeps its IV inside the metadata. The key
        /// size comes from the Aes default and is not set here, and ResizeKey fits the key to it.
        /// </summary>
        private BinaryWriter CreateEncryptBinaryWriter(string outputFileFullName, byte[] key, byte[] iv, FileMode fileMode)
        {
            Aes aes = Aes.Create();
            aes.Key = ResizeKey(key, aes.KeySize / 8);
            aes.IV = iv;
            var encryptor = aes.CreateEncryptor();

            return new BinaryWriter(new CryptoStream(new FileStream(outputFileFullName, fileMode, FileAccess.Write), encryptor, CryptoStreamMode.Write));
        }

        public BinaryWriter CreateEncryptBinaryWriter(string outputFileFullName, byte[] key)
        {
            return new BinaryWriter(CreateEncryptCryptoStream(outputFileFullName, key));
        }
        public StreamWriter CreateEncryptStreamWriter(string outputFileFullName, byte[] key)
        {
            return new StreamWriter(CreateEncryptCryptoStream(outputFileFullName, key));
        }
        /// <summary>
        /// Creates or truncates the file, writes a freshly generated 16-byte IV unencrypted, then
        /// returns a stream that encrypts everything written after it. The caller must dispose the
        /// writer so that the final block is flushed and the file closed.
        /// </summary>
        private CryptoStream CreateEncryptCryptoStream(string outputFileFullName, byte[] key)
        {
            Aes aes = Aes.Create();
            aes.BlockSize = 128;
            aes.KeySize = 256;
            aes.Key = ResizeKey(key, aes.KeySize / 8);
            aes.GenerateIV();
            FileStream fileStreamOut = new FileStream(outputFileFullName, FileMode.Create, FileAccess.Write);
            fileStreamOut.Write(aes.IV);

            var encryptor = aes.CreateEncryptor();
            return new CryptoStream(fileStreamOut, encryptor, CryptoStreamMode.Write);
        }

        /// <summary>暗号化ファイルの先頭から16バイトにある初期化ベクトルをバイト配列で取得する。</summary>
        private byte[] GetIvFromCryptBytes(byte[] cryptBytes)
        {
            // Both Encrypt output and container metadata begin with the IV, so the first 16 bytes
            // are taken as is.
            return KsFunc.SubBytes(cryptBytes, 0, 16);
        }

        /// <summary>暗号化した文字列を復号する。</summary>
        public string Decrypt(string cryptBase64String, byte[] key)
        {
            // FromBase64String throws on text that isn't valid Base64; only the decryption step
            // below catches errors.
            var cryptBytes = Convert.FromBase64String(cryptBase64String);
            return KsFunc.FromBytes(Decrypt(cryptBytes, key));
        }

        /// <summary>暗号化したバイト配列を復号する。</summary>
        public byte[] Decrypt(byte[] cryptBytes, byte[] key)
        {
            // The input is the IV (16 bytes) followed by ciphertext, as Encrypt produces it. Fewer
            // than 16 bytes make the array size negative and throw before the try.
            var iv = GetIvFromCryptBytes(cryptBytes);
            byte[] encrybyte = new byte[cryptBytes.Length - 16];
            Array.Copy(cryptBytes, 16, encrybyte, 0, cryptBytes.Length - 16);
            Aes aes = Aes.Create();
            aes.KeySize = 256;
            aes.Key = ResizeKey(key, aes.KeySize / 8);
            aes.IV = iv;
            // Any failure in the transform, such as a padding mismatch, returns null instead of
            // throwing.
            ICryptoTransform transform = aes.CreateDecryptor();
            try
            {
                return transform.TransformFinalBlock(encrybyte, 0, encrybyte.Length);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>文字列を暗号化し Base64 に変換する。</summary>
        public string Encrypt(string plainText, byte[] key)
        {
            return Convert.ToBase64String(Encrypt(KsFunc.ToBytes(plainText), key));
        }

        /// <summary>バイト配列を暗号化する。</summary>
        public byte[] Encrypt(byte[] plainBytes, byte[] key)
        {
            // A null input gives null. Each call draws a new random IV, so the same input encrypts
            // differently every time. With the default PKCS7 padding, 100 plaintext bytes become
            // 112 bytes of ciphertext plus the 16-byte IV, 128 in all; an exact multiple such as
            // 96 also grows to 112.
            if (plainBytes == null) return null;
            Aes aes = Aes.Create();
            aes.BlockSize = 128;
            aes.KeySize = 256;
            aes.Key = ResizeKey(key, aes.KeySize / 8);
            aes.GenerateIV();
            ICryptoTransform transform = aes.CreateEncryptor();
            try
            {
                byte[] cryptBytes = transform.TransformFinalBlock(plainBytes, 0, plainBytes.Length);
                return KsFunc.ConcatBytes(aes.IV, cryptBytes);
            }
            catch (Exception)
            {
                return null;
            }
        }

        /// <summary>バイト配列のバイト数を指定した数に変更する。</summary>
        private byte[] ResizeKey(byte[] key, int newByteSize)
        {
            // Shorter input is zero-padded and longer input truncated: 10 bytes become 32 with 22
            // trailing zeros, and 40 bytes keep their first 32. Input of exactly the requested
            // size is returned as the same array, not a copy.
            byte[] newKey = new byte[newByteSize];
            if (key.Length < newByteSize)
            {
                for (int i = 0; i < key.Length; i++)
                {
                    newKey[i] = key[i];
                }
            }
            else if (key.Length > newByteSize)
            {
                for (int i = 0; i < newByteSize; i++)
                {
                    newKey[i] = key[i];
                }
            }
            else
            {
                return key;
            }

            return newKey;
        }
    }
}
