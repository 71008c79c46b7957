// Draws a mesh placed by WorldViewProjectionMatrix with the texture BaseTexture, tinted by Tint.
float4x4 WorldViewProjectionMatrix;
float4 Tint = float4(1, 1, 1, 1);
texture BaseTexture;

sampler BaseSampler = sampler_state
{
    Texture = <BaseTexture>;
    MinFilter = Linear;
    MagFilter = Linear;
};

struct VS_OUTPUT
{
    float4 Position : POSITION;
    float2 Tex : TEXCOORD0;
};

VS_OUTPUT VS(float4 Position : POSITION, float2 Tex : TEXCOORD0)
{
    VS_OUTPUT Out;
    Out.Position = mul(Position, WorldViewProjectionMatrix);
    Out.Tex = Tex;
    return Out;
}

float4 PS(float2 Tex : TEXCOORD0) : COLOR
{
    return tex2D(BaseSampler, Tex) * Tint;
}

technique Textured
{
    pass P0
    {
        VertexShader = compile vs_2_0 VS();
        PixelShader = compile ps_2_0 PS();
    }
}
