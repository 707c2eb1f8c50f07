using System;
using System.Runtime.Serialization;
using Torvolio.PrilaZo.Collections;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// An article that a parts list counts: its number, name and description, the catalogue paths
	/// it is filed under, how many pieces one unit holds, its dimensions and its single price.
	/// Subclasses add the data of their kind of article and write it with <see cref="GetObjectData"/>.
	/// </summary>
	[Serializable]
	public abstract class BaseArticle : ISerializable, ICloneable
	{
		protected BaseList<string> paths;
		protected string articleName;
		protected string articleNumber;
		protected string description;
		protected double unitAmount = 1.0;
		protected ArticleUnit unitType;
		protected double depth;
		protected double length;
		protected double height;
		protected double price;

		protected BaseArticle()
		{
			this.paths = new BaseList<string>();
		}

		protected BaseArticle(BaseArticle source)
		{
			this.paths = new BaseList<string>(source.paths);
			this.articleName = source.articleName;
			this.articleNumber = source.articleNumber;
			this.description = source.description;
			this.unitAmount = source.unitAmount;
			this.unitType = source.unitType;
			this.depth = source.depth;
			this.length = source.length;
			this.height = source.height;
			this.price = source.price;
		}

		protected BaseArticle(SerializationInfo info, StreamingContext context)
		{
			this.paths = (BaseList<string>)info.GetValue("Paths", typeof(BaseList<string>));
			this.articleName = info.GetString("ArticleName");
			this.articleNumber = info.GetString("ArticleNumber");
			this.description = info.GetString("Description");
			this.unitAmount = info.GetDouble("UnitAmount");
			this.unitType = (ArticleUnit)info.GetValue("UnitType", typeof(ArticleUnit));
			this.depth = info.GetDouble("Depth");
			this.length = info.GetDouble("Length");
			this.height = info.GetDouble("Height");
			this.price = info.GetDouble("Price");
		}

		/// <summary>
		/// The catalogue folders the article is filed under.
		/// </summary>
		public BaseList<string> Paths
		{
			get { return this.paths; }
		}

		public string ArticleName
		{
			get { return this.articleName; }
			set { this.articleName = value; }
		}

		public string ArticleNumber
		{
			get { return this.articleNumber; }
			set { this.articleNumber = value; }
		}

		public string Description
		{
			get { return this.description; }
			set { this.description = value; }
		}

		/// <summary>
		/// How many pieces one unit of the article holds (a parts list orders whole units).
		/// </summary>
		public double UnitAmount
		{
			get { return this.unitAmount; }
			set { this.unitAmount = value; }
		}

		public ArticleUnit UnitType
		{
			get { return this.unitType; }
			set { this.unitType = value; }
		}

		public double Depth
		{
			get { return this.depth; }
			set { this.depth = value; }
		}

		public double Length
		{
			get { return this.length; }
			set { this.length = value; }
		}

		public double Height
		{
			get { return this.height; }
			set { this.height = value; }
		}

		/// <summary>
		/// The price of one piece.
		/// </summary>
		public double Price
		{
			get { return this.price; }
			set { this.price = value; }
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("Paths", this.paths, typeof(BaseList<string>));
			info.AddValue("ArticleName", this.articleName);
			info.AddValue("ArticleNumber", this.articleNumber);
			info.AddValue("Description", this.description);
			info.AddValue("UnitAmount", this.unitAmount);
			info.AddValue("UnitType", this.unitType, typeof(ArticleUnit));
			info.AddValue("Depth", this.depth);
			info.AddValue("Length", this.length);
			info.AddValue("Height", this.height);
			info.AddValue("Price", this.price);
		}

		public abstract object Clone();
	}
}
