/*
 * Keeps a drawing object plus a typed reference chosen by its runtime class name. At most one of
 * the five typed fields is set, and none is set when the class name matches no case.
 */
using System;

namespace JalvoRia.Xlsx
{
	/// <summary>
	/// Group parameters
	/// </summary>
	internal class DrawParam
	{
		internal XlsxBaseDrw baseDrw;

		internal CT_graphicFrame graphicFrame;
		internal CT_cxnSp cxnSp;
		internal CT_grpSp grpSp;
		internal CT_pic pic;
		internal CT_sp sp;

		public DrawParam( XlsxBaseDrw child )
		{
			baseDrw = child;

			Type type = child.GetType();
			switch ( type.Name )
			{
				case "CT_graphicFrame":
					graphicFrame = (CT_graphicFrame)child;
					break;
				case "CT_cxnSp":
					cxnSp = (CT_cxnSp)child;
					break;
				case "CT_grpSp":
					grpSp = (CT_grpSp)child;
					break;
				case "CT_pic":
					pic = (CT_pic)child;
					break;
				case "CT_sp":
					sp = (CT_sp)child;
					break;
			}
		}
	}

}
