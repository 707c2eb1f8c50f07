using System;
using System.ComponentModel;
using System.Runtime.Serialization;

namespace Torvolio.CyCore.Export
{
	/// <summary>
	/// One position of a parts list: an article with the number of pieces needed (AmountNet), the
	/// number of units ordered (Amount), its position number and discount, and the prices that follow.
	/// </summary>
	[Serializable]
	public class PartsListItem : ISerializable, ICloneable
	{
		private BaseArticle article;
		private Guid parentArticleGuid;
		private double amount;
		private double amountNet;
		private int position;
		private double discount;

		public PartsListItem(BaseArticle article, Guid parentArticleGuid)
		{
			this.article = article;
			this.parentArticleGuid = parentArticleGuid;
		}

		protected PartsListItem(PartsListItem source)
		{
			this.article = source.article != null ? (BaseArticle)source.article.Clone() : null;
			this.parentArticleGuid = source.parentArticleGuid;
			this.amount = source.amount;
			this.amountNet = source.amountNet;
			this.position = source.position;
			this.discount = source.discount;
		}

		protected PartsListItem(SerializationInfo info, StreamingContext context)
		{
			this.article = (BaseArticle)info.GetValue("Article", typeof(BaseArticle));
			this.parentArticleGuid = (Guid)info.GetValue("ParentArticleGuid", typeof(Guid));
			this.amount = info.GetDouble("Amount");
			this.amountNet = info.GetDouble("AmountNet");
			this.position = info.GetInt32("Position");
			this.discount = info.GetDouble("Discount");
		}

		/// <summary>
		/// The article the position counts.
		/// </summary>
		[Browsable(false)]
		public BaseArticle Article
		{
			get { return this.article; }
		}

		/// <summary>
		/// The article this position belongs to (Guid.Empty for a position of its own).
		/// </summary>
		[Browsable(false)]
		public Guid ParentArticleGuid
		{
			get { return this.parentArticleGuid; }
		}

		public int Position
		{
			get { return this.position; }
			set { this.position = value; }
		}

		/// <summary>
		/// The number of units ordered.
		/// </summary>
		public double Amount
		{
			get { return this.amount; }
			set { this.amount = value; }
		}

		/// <summary>
		/// The number of pieces needed.
		/// </summary>
		public double AmountNet
		{
			get { return this.amountNet; }
			set { this.amountNet = value; }
		}

		public string ArticleNumber
		{
			get { return this.article.ArticleNumber; }
		}

		public string ArticleName
		{
			get { return this.article.ArticleName; }
		}

		/// <summary>
		/// How many pieces one unit of the article holds.
		/// </summary>
		public double UnitAmount
		{
			get { return this.article.UnitAmount; }
		}

		/// <summary>
		/// The discount as a fraction of the price (0.1 = 10 %).
		/// </summary>
		public double Discount
		{
			get { return this.discount; }
			set { this.discount = value; }
		}

		/// <summary>
		/// The single price of the article less the discount.
		/// </summary>
		public double DisplayPrice
		{
			get { return this.article.Price * (1.0 - this.discount); }
		}

		/// <summary>
		/// The price of the position: the units ordered at the discounted single price.
		/// </summary>
		public double Price
		{
			get { return this.amount * this.DisplayPrice; }
		}

		public virtual void GetObjectData(SerializationInfo info, StreamingContext context)
		{
			info.AddValue("Article", this.article, typeof(BaseArticle));
			info.AddValue("ParentArticleGuid", this.parentArticleGuid);
			info.AddValue("Amount", this.amount);
			info.AddValue("AmountNet", this.amountNet);
			info.AddValue("Position", this.position);
			info.AddValue("Discount", this.discount);
		}

		/// <summary>
		/// Two positions are equal when they count the same article number with the same amounts,
		/// position number and discount.
		/// </summary>
		public virtual bool Equals(PartsListItem other)
		{
			return other != null && this.ArticleNumber == other.ArticleNumber && this.parentArticleGuid == other.parentArticleGuid
				&& this.amount == other.amount && this.amountNet == other.amountNet && this.position == other.position
				&& this.discount == other.discount;
		}

		public virtual object Clone()
		{
			return new PartsListItem(this);
		}
	}
}
