/*
 * Draws a flat rectangle of any size through one shared effect. Init must run first: it stores the
 * device and effect, builds the vertex declaration, four textured vertices and the index list for
 * two triangles. Each Draw rewrites the vertex positions for the requested size in the local XZ
 * plane at Y=0, centred on the origin, then renders with the chosen technique and world matrix.
 */
using Bash.GameObjects;

using Microsoft.Xna.Framework;
using Microsoft.Xna.Framework.Graphics;

namespace Bash.Utils
{
    //===============================================================
    public static class Quad
    {
        private static VertexDeclaration        m_VertexDecl;
        private static VertexPositionTexture[]  m_Vertices;
        private static short[]                  m_IB;
        private static GraphicsDevice           m_GraphicsDevice;
        private static Effect                   m_Shader;

        //-----------------------------------------------------------
        public static void Init( GraphicsDevice graphicsDevice, Effect shader )
        {
            m_GraphicsDevice    = graphicsDevice;
            m_Shader            = shader;

            m_VertexDecl = new VertexDeclaration(graphicsDevice, VertexPositionTexture.VertexElements);

            // Positions start at zero and Draw sets them. The UVs run (1,1), (0,1), (0,0), (1,0),
            // so u grows toward -X and v toward -Z.
            m_Vertices = new VertexPositionTexture[]
                                   { new VertexPositionTexture( new Vector3(0.0f, 0.0f, 0.0f), Vector2.One ),
                                     new VertexPositionTexture( new Vector3(0.0f, 0.0f, 0.0f), Vector2.UnitY ),
                                     new VertexPositionTexture( new Vector3(0.0f, 0.0f, 0.0f), Vector2.Zero ),
                                     new VertexPositionTexture( new Vector3(0.0f, 0.0f, 0.0f), Vector2.UnitX ) };
                                    

            // Triangles 0-1-2 and 2-3-0 share the diagonal from corner 0 to corner 2.
            m_IB = new short[] {0,1,2,  2,3,0};                                     
        }

        //-----------------------------------------------------------
        public static void Draw( float width, float height, TECHNIQUE technique, Matrix world )
        {
            // update vert values
            m_Vertices[ 0 ].Position.X = -width / 2;
            // For example, a width of 4 and a height of 2 put the corners at X ±2 and Z ±1.
            m_Vertices[ 0 ].Position.Y = 0;
            m_Vertices[ 0 ].Position.Z = -height / 2;
            
            m_Vertices[ 1 ].Position.X =  width / 2;
            m_Vertices[ 1 ].Position.Y = 0;
            m_Vertices[ 1 ].Position.Z = -height / 2;

            m_Vertices[ 2 ].Position.X =  width / 2;
            m_Vertices[ 2 ].Position.Y = 0;
            m_Vertices[ 2 ].Position.Z =  height / 2;

            m_Vertices[ 3 ].Position.X = -width / 2;
            m_Vertices[ 3 ].Position.Y = 0;
            m_Vertices[ 3 ].Position.Z =  height / 2;
            
            // setup effect file
            m_Shader.CurrentTechnique = m_Shader.Techniques[ EffectHelper.GetTechnique(technique) ];
            // Only World is set here, so the effect's other parameters must already hold this
            // draw's values.
            m_Shader.Parameters[ "World" ].SetValue( world );
            
            m_Shader.Begin();

            // Begin current technique
            foreach( EffectPass pass in m_Shader.CurrentTechnique.Passes )
            {
                pass.Begin();

                m_GraphicsDevice.VertexDeclaration = m_VertexDecl;
                // Draws 4 vertices as 2 triangles straight from the arrays, with no GPU buffers.
                m_GraphicsDevice.DrawUserIndexedPrimitives<VertexPositionTexture>(PrimitiveType.TriangleList, m_Vertices, 0, 4, m_IB, 0, 2);

                pass.End();
            }

            // ending the effect and all underlying passes
            m_Shader.End();
        }
    }
}
