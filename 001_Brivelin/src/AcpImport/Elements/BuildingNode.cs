namespace AcpImport.Elements
{
	/// <summary>
	/// Data about a building of an AcpProject.
	/// </summary>
	internal class BuildingNode : ProjectNode
	{
		#region Public constructor

		/// <summary>
		/// Initializes a new instance of the BuildingNode class.
		/// </summary>
		/// <param name="parent">The project the building belongs to.</param>
		/// <param name="name">The building name.</param>
		public BuildingNode(ProjectRoot parent, string name)
			: base(parent, name, false)
		{
		}

		/// <summary>
		/// The base copy constructor clones the stories; description and angle are copied here.
		/// </summary>
		public BuildingNode(BuildingNode source)
			: base(source)
		{
			this.description = source.description;
			this.angle = source.angle;
		}
		#endregion

		public override object Clone()
		{
			return new BuildingNode(this);
		}

		#region Public properties

		/// <summary>
		/// Gets or sets the description of the building.
		/// </summary>
		public string Description
		{
			get
			{
				return this.description;
			}
			set
			{
				this.description = value;
			}
		}

		/// <summary>
		/// Gets or sets the angle of the building.
		/// </summary>
		public float Angle
		{
			get
			{
				return this.angle;
			}
			set
			{
				this.angle = value;
			}
		}

		/// <summary>
		/// Gets the number of chosen stories.
		/// </summary>
		public int StoryCount
		{
			get
			{
				int count = 0;
				// Buildings are never leaves, so Children is not null. Children that are not
				// StoryEntry are skipped.
				foreach (ProjectNode child in Children)
				{
					StoryEntry story = child as StoryEntry;
					if ((story != null) && story.Chosen)
					{
						count++;
					}
				}
				// Recounted on every access. With three stories of which two are chosen, this
				// returns 2.
				return count;
			}
		}

		/// <summary>
		/// Gets the number of walls of all chosen stories.
		/// </summary>
		public int WallCount
		{
			get
			{
				int count = 0;
				foreach (ProjectNode child in Children)
				{
					StoryEntry story = child as StoryEntry;
					if ((story != null) && story.Chosen)
					{
						// Walls of unchosen stories are not counted: chosen stories with 10 and 5
						// walls give 15.
						count += story.WallCount;
					}
				}
				return count;
			}
		}
		#endregion

		#region Private fields

		private string description;
		private float angle;

		#endregion
	}
}
