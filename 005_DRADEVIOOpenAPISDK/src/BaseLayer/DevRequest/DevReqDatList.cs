/*
 * Keeps the registered device requests (DevReqDat entries, each with a target IP address, a
 * message name and a callback) and finds the callback that should receive an incoming message.
 * Each member locks the inner ArrayList's SyncRoot, and the SyncRoot property exposes that same
 * object, so a caller can hold it across several calls. GetCallback looks for an exact address
 * match first and falls back to entries registered as "NOT_SELECT". GetCallbackRegistIPAddress
 * runs only the first search and returns the stored address text.
 */
using System;
using System.Collections;
using System.Net;

namespace DRADEVIO.OpenAPISDK.BaseLayer.DevRequest
{
	/// <SUMMARY>
	/// デバイス要求データクラス.
	/// </SUMMARY>
	internal class DevReqDatList : ICollection
	{
		ArrayList m_List;

		/// <SUMMARY>
		/// コンストラクタ
		/// </SUMMARY>
		public DevReqDatList()
		{
			// The synchronized wrapper and the explicit lock blocks below share one SyncRoot, so a
			// thread that already holds it re-enters without blocking.
			m_List = ArrayList.Synchronized(new ArrayList());
		}
		#region ICollection インターフェイスの実装
		/// <SUMMARY>
		/// 要素を配列にコピー
		/// </SUMMARY>
		public virtual void CopyTo(System.Array array, int arrayIndex)
		{
			if (array != null && array.Rank != 1)
			{
				throw new ArgumentException("Only single dimensional arrays are supported for the requested action.");
			}

			lock (m_List.SyncRoot)
			{
				// Items are written in list order starting at arrayIndex; SetValue throws if the
				// array is too short or has an incompatible element type.
				foreach (DevReqDat item in m_List)
				{
					array.SetValue(item, arrayIndex);
					arrayIndex += 1;
				}
			}
		}

		/// <SUMMARY>
		/// 列挙子を返す
		/// </SUMMARY>
		public virtual IEnumerator GetEnumerator()
		{
			IEnumerator enumerator;
			lock (m_List.SyncRoot)
			{
				// The enumerator is handed the live list, not a copy, so the lock covers only its
				// creation; Add or Remove during enumeration changes what MoveNext and Current
				// see.
				enumerator = new Enumerator(m_List);
			}
			return enumerator;
		}
		#endregion

		#region Enumerator クラス

		// <SUMMARY>
		// リストの要素を列挙するためのクラスです。
		// </SUMMARY>
		private class Enumerator : IEnumerator
		{
			private ArrayList m_List;
			private int m_Index;

			// <SUMMARY>
			// リストで指定された ArrayList を使用して、指定されたリストの要素を
			// 列挙する Enumerator クラスのインスタンスを初期化します。
			// <PARAM name="list">要素を列挙するリスト。</PARAM>
			// </SUMMARY>
			internal Enumerator(ArrayList list)
			{
				m_List = list;
				// -1 means "before the first element"; Current throws until MoveNext has been
				// called.
				m_Index = -1;
			}

			// <SUMMARY>
			// リストの最初の要素の直前の位置にインデックスを設定します。
			// このメソッドを呼び出したら、列挙子は最初の要素を参照するために
			// MoveNext を呼び出す必要があります。
			// </SUMMARY>
			public virtual void Reset()
			{
				m_Index = -1;
			}

			// <SUMMARY>
			// 列挙子を次の要素に進めます。
			// </SUMMARY>
			// <RETURNS>
			// 次の要素が見つかった場合は true。見つからなかった場合は false、
			// コレクションの終わりを示します。
			// </RETURNS>
			public virtual bool MoveNext()
			{
				// The index stops at Count, so calls past the end keep returning false. With Count
				// 2 and a start of -1: 0 gives true, 1 gives true, 2 gives false, and it stays at
				// 2 and false.
				if ((m_Index < m_List.Count))
				{
					m_Index += 1;
				}
				return (m_Index != m_List.Count);
			}

			// <SUMMARY>
			// 列挙子の現在の要素を返します。
			// </SUMMARY>
			public virtual object Current
			{
				get
				{
					ValidateIndex();
					// Only valid between a MoveNext that returned true and the end of the list;
					// otherwise ValidateIndex throws InvalidOperationException.
					return m_List[m_Index];
				}
			}

			private void ValidateIndex()
			{
				if ((m_Index < 0) || (m_Index >= m_List.Count))
				{
					throw new System.InvalidOperationException("Enumerator is before or after the collection.");
				}
			}
		}

		#endregion

		public DevReqDat this[int index]
		{
			get
			{
				DevReqDat reqDat;
				lock (m_List.SyncRoot)
				{
					reqDat = (DevReqDat)m_List[index];
				}
				return reqDat;
			}
			set
			{
				lock (m_List.SyncRoot)
				{
					m_List[index] = value;
				}
			}
		}

		public int Add(DevReqDat value)
		{
			int ret;
			lock (m_List.SyncRoot)
			{
				ret = m_List.Add(value);
			}
			return ret;
		}

		public void Remove(DevReqDat value)
		{
			lock (m_List.SyncRoot)
			{
				m_List.Remove(value);
			}
		}

		/// <SUMMARY>
		/// コールバックの取得
		/// 	
		/// 取得対象
		/// 1.送信先IPアドレスが一致する登録済みコールバック
		/// 2.送信先IPアドレスが"NOT_SELECT"の登録済みコールバック
		/// 説明
		/// 1.2の優先順位は必ず1の登録済みコールバックが優先される
		/// どちらも無い場合はnullを返す
		/// </SUMMARY>
		public Object GetCallback(string messageName, string ipAddress)
		{
			lock (m_List.SyncRoot)
			{
				foreach (DevReqDat reqDat in m_List)
				{
					// The addresses are compared as parsed IPAddress values, so different
					// spellings of one address match, such as "::1" and "0:0:0:0:0:0:0:1". Parse
					// throws on a null or malformed address, and the argument is parsed only when
					// a non-wildcard entry is reached. The first entry in list order that matches
					// wins.
					if ((reqDat.DeviceInfo.IPAddress != "NOT_SELECT") && IPAddress.Parse(reqDat.DeviceInfo.IPAddress).Equals(IPAddress.Parse(ipAddress)) && (reqDat.DevReqMessage == messageName))
					{
						return reqDat.Callback;
					}
				}
				// The second pass runs only after no exact match was found, so a specific
				// registration always beats a "NOT_SELECT" one for the same message name.
				foreach (DevReqDat reqDat in m_List)
				{
					if ((reqDat.DeviceInfo.IPAddress == "NOT_SELECT") && (reqDat.DevReqMessage == messageName))
					{
						return reqDat.Callback;
					}
				}
			}
			return null;
		}

		/// <SUMMARY>
		///送信先IPアドレスが一致する登録済みコールバック設定IPアドレスを取得する
		/// </SUMMARY>
		public string GetCallbackRegistIPAddress(string messageName, string ipAddress)
		{
			lock (m_List.SyncRoot)
			{
				foreach (DevReqDat reqDat in m_List)
				{
					if ((reqDat.DeviceInfo.IPAddress != "NOT_SELECT") && IPAddress.Parse(reqDat.DeviceInfo.IPAddress).Equals(IPAddress.Parse(ipAddress)) && (reqDat.DevReqMessage == messageName))
					{
						// Returns the address as it was registered, which may be spelled
						// differently from ipAddress; returns null when only wildcard entries
						// match.
						return reqDat.DeviceInfo.IPAddress;
					}
				}
			}
			return null;
		}

		public bool IsSynchronized
		{
			get { return m_List.IsSynchronized; }
		}

		public object SyncRoot
		{
			get { return m_List.SyncRoot; }
		}

		public int Count
		{
			get
			{
				int cnt;
				lock (m_List.SyncRoot)
				{
					cnt = m_List.Count;
				}
				return cnt;
			}
		}
	}
}
